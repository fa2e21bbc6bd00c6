''' <summary>
''' Checks the typed DataSet25 through its public surface: each of the four tables numbers its rows
''' from 0, finds, edits and removes them by key, and exposes per-column null helpers and typed row
''' events. Several tests walk ds.Tables and build member names from table and column names with
''' CallByName or reflection, so they cover every table and column without naming each one and
''' depend on that naming pattern holding. Others round-trip data through WriteXml/ReadXml,
''' XmlSerializer and BinaryFormatter and check schema providers, Clone, Copy, key constraints and
''' the 255-character limit.
''' </summary>
Public Class DataSet25Tests

    <Fact>
    Public Sub StudentsAreNumberedFoundChangedAndRemoved()
        Dim ds As New DataSet25()
        ' The key is assigned by the table, not passed in: a fresh table gives 0, then 1 for the
        ' next row.
        Assert.Equal(0, ds.T_Alumnos.AddT_AlumnosRow("x", "x", "x", "x", "x", "x", "x", "x").No_Registro)
        Assert.Equal(1, ds.T_Alumnos.AddT_AlumnosRow("a1", "a2", "a3", "a4", "a5", "a6", "a7", "a8").No_Registro)
        Dim row = ds.T_Alumnos.FindByNo_Registro(1)
        ' Pairs each constructor argument with the property it lands in, so a reordered parameter
        ' shows up as a mismatch.
        Assert.Equal({"a1", "a2", "a3", "a4", "a5", "a6", "a7", "a8"}, {row.Anio_Electivo, row.Nombre_del_Alumno, row.RNE_del_Alumno, row.Modalidad, row.Curso, row.Seccion, row.Registrado_por, row.Fecha_de_Registro})
        row.Curso = "changed"
        Assert.Equal("changed", ds.T_Alumnos.FindByNo_Registro(1).Curso)
        ds.T_Alumnos.RemoveT_AlumnosRow(row)
        Assert.Null(ds.T_Alumnos.FindByNo_Registro(1))
    End Sub

    <Fact>
    Public Sub BooksAreNumberedFoundChangedAndRemoved()
        Dim ds As New DataSet25()
        Assert.Equal(0, ds.T_Inventario.AddT_InventarioRow("x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x").No_Registro)
        Assert.Equal(1, ds.T_Inventario.AddT_InventarioRow("b1", "b2", "b3", "b4", "b5", "b6", "b7", "b8", "b9", "b10", "b11", "b12").No_Registro)
        Dim row = ds.T_Inventario.FindByNo_Registro(1)
        ' Cantidad is stored as text like every other non-key column, so quantities are strings.
        Assert.Equal({"b1", "b2", "b3", "b4", "b5", "b6", "b7", "b8", "b9", "b10", "b11", "b12"}, {row.Anio_Electivo, row.Nombre_del_Libro, row.Nombre_del_Autor, row.Editorial, row.Cantidad, row.Materia, row.Codigo_del_Libro, row.Modalidad, row.Curso, row.Seccion, row.Registrado_por, row.Fecha_de_Registro})
        row.Cantidad = "7"
        Assert.Equal("7", ds.T_Inventario.FindByNo_Registro(1).Cantidad)
        ds.T_Inventario.RemoveT_InventarioRow(row)
        Assert.Null(ds.T_Inventario.FindByNo_Registro(1))
    End Sub

    <Fact>
    Public Sub LoansAreNumberedFoundChangedAndRemoved()
        Dim ds As New DataSet25()
        Assert.Equal(0, ds.T_Prestamos.AddT_PrestamosRow("x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x").No_Prestamo)
        Assert.Equal(1, ds.T_Prestamos.AddT_PrestamosRow("p1", "p2", "p3", "p4", "p5", "p6", "p7", "p8", "p9", "p10", "p11", "p12", "p13").No_Prestamo)
        Dim row = ds.T_Prestamos.FindByNo_Prestamo(1)
        ' In T_Prestamos the RNE is the third argument, right after the student's name.
        Assert.Equal({"p1", "p2", "p3", "p4", "p5", "p6", "p7", "p8", "p9", "p10", "p11", "p12", "p13"}, {row.Anio_Electivo, row.Nombre_del_Alumno, row.RNE_del_Alumno, row.Modalidad, row.Curso, row.Seccion, row.Codigo_del_Libro, row.Nombre_del_Libro, row.Nombre_del_Autor, row.Editorial, row.Materia, row.Entregado_por, row.Fecha_de_Prestamo})
        row.Entregado_por = "changed"
        Assert.Equal("changed", ds.T_Prestamos.FindByNo_Prestamo(1).Entregado_por)
        ds.T_Prestamos.RemoveT_PrestamosRow(row)
        Assert.Null(ds.T_Prestamos.FindByNo_Prestamo(1))
    End Sub

    <Fact>
    Public Sub ReturnsAreNumberedFoundChangedAndRemoved()
        Dim ds As New DataSet25()
        Assert.Equal(0, ds.T_Entregas.AddT_EntregasRow("x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x").No_Entrega)
        Assert.Equal(1, ds.T_Entregas.AddT_EntregasRow("e1", "e2", "e3", "e4", "e5", "e6", "e7", "e8", "e9", "e10", "e11", "e12", "e13").No_Entrega)
        Dim row = ds.T_Entregas.FindByNo_Entrega(1)
        ' In T_Entregas the RNE comes sixth, after Seccion, which differs from T_Prestamos.
        Assert.Equal({"e1", "e2", "e3", "e4", "e5", "e6", "e7", "e8", "e9", "e10", "e11", "e12", "e13"}, {row.Anio_Electivo, row.Nombre_del_Alumno, row.Modalidad, row.Curso, row.Seccion, row.RNE_del_Alumno, row.Codigo_del_Libro, row.Nombre_del_Libro, row.Nombre_del_Autor, row.Editorial, row.Materia, row.Recibido_por, row.Fecha_de_Entrega})
        row.Recibido_por = "changed"
        Assert.Equal("changed", ds.T_Entregas.FindByNo_Entrega(1).Recibido_por)
        ds.T_Entregas.RemoveT_EntregasRow(row)
        Assert.Null(ds.T_Entregas.FindByNo_Entrega(1))
    End Sub

    ' Every typed field of every table, through its own IsXNull, SetXNull and property.
    <Fact>
    Public Sub EmptyFieldsAreNullAndReadingThemThrows()
        Dim ds As New DataSet25()
        For Each table As DataTable In ds.Tables
            Dim name = table.TableName
            ' The typed NewXRow and AddXRow members are found by name from the table name, for
            ' example NewT_AlumnosRow.
            Dim row As Object = CallByName(table, "New" & name & "Row", CallType.Method)
            CallByName(table, "Add" & name & "Row", CallType.Method, row)
            ' Column 0 is the auto-assigned key, 0 for the first row of each table.
            Assert.Equal(0, CType(row, DataRow)(0))
            For Each column As DataColumn In table.Columns
                ' The key column is skipped because it is read-only and never null.
                If column.Ordinal = 0 Then Continue For
                Dim field = column.ColumnName
                Assert.True(CallByName(row, "Is" & field & "Null", CallType.Method))
                ' Assigns "v" through the typed property setter so the null check can flip to
                ' False.
                CallByName(row, field, CallType.Let, "v")
                Assert.False(CallByName(row, "Is" & field & "Null", CallType.Method))
                CallByName(row, "Set" & field & "Null", CallType.Method)
                Assert.True(CallByName(row, "Is" & field & "Null", CallType.Method))
                ' Reading a null column through its typed getter throws StrongTypingException
                ' whose message names both the column and the table.
                Dim e = Assert.Throws(Of StrongTypingException)(Sub() CallByName(row, field, CallType.Get))
                Assert.Contains("column '" & field & "' in table '" & name & "'", e.Message)
            Next
        Next
    End Sub

    <Fact>
    Public Sub TypedRowEventsCarryTheRowAndAction()
        Dim ds As New DataSet25()
        For Each table As DataTable In ds.Tables
            Dim seen As New List(Of String)
            Dim rows As New List(Of Object)
            For Each kind In {"Changing", "Changed", "Deleting", "Deleted"}
                ' Sender and e are typed Object, so e.Action and e.Row are resolved late-bound;
                ' this lets one lambda serve every table's own event-args type.
                Dim record As Action(Of Object, Object) = Sub(sender, e)
                                                              seen.Add(kind & " " & e.Action.ToString())
                                                              rows.Add(e.Row)
                                                          End Sub
                ' Event names follow TableName & "Row" & kind, for example
                ' T_InventarioRowDeleting.
                Dim evt = table.GetType().GetEvent(table.TableName & "Row" & kind)
                ' CreateDelegate rebinds the lambda's target and method to the event's specific
                ' handler type, which a plain Action cannot be added as.
                evt.AddEventHandler(table, [Delegate].CreateDelegate(evt.EventHandlerType, record.Target, record.Method))
            Next
            ' Adding, then setting column 1, then deleting should raise each pair of
            ' Changing/Changed or Deleting/Deleted events in that order, with actions Add, Change
            ' and Delete.
            Dim row = table.Rows.Add()
            row(1) = "v"
            row.Delete()
            Assert.Equal({"Changing Add", "Changed Add", "Changing Change", "Changed Change", "Deleting Delete", "Deleted Delete"}, seen)
            ' All six events must hand out the very row instance returned by Rows.Add.
            Assert.All(rows, Sub(r) Assert.Same(row, r))
        Next
    End Sub

    <Fact>
    Public Sub WriteXmlThenReadXmlGivesTheSameTypedRows()
        Dim ds As New DataSet25()
        ' Nulling Curso checks that a null value survives the XML round trip rather than turning
        ' into an empty string.
        ds.T_Alumnos.AddT_AlumnosRow("a1", "a2", "a3", "a4", "a5", "a6", "a7", "a8").SetCursoNull()
        ds.T_Inventario.AddT_InventarioRow("b1", "b2", "b3", "b4", "b5", "b6", "b7", "b8", "b9", "b10", "b11", "b12")
        ds.T_Prestamos.AddT_PrestamosRow("p1", "p2", "p3", "p4", "p5", "p6", "p7", "p8", "p9", "p10", "p11", "p12", "p13")
        ds.T_Entregas.AddT_EntregasRow("e1", "e2", "e3", "e4", "e5", "e6", "e7", "e8", "e9", "e10", "e11", "e12", "e13")
        Dim stream As New MemoryStream()
        ds.WriteXml(stream, XmlWriteMode.WriteSchema)
        ' The stream must be rewound, or ReadXml starts at the end and loads nothing.
        stream.Position = 0
        Dim loaded As New DataSet25()
        loaded.ReadXml(stream)
        For Each table As DataTable In ds.Tables
            ' ItemArray includes the key, so keys are kept as written, not renumbered.
            Assert.Equal(table.Rows(0).ItemArray, loaded.Tables(table.TableName).Rows(0).ItemArray)
        Next
        Assert.True(loaded.T_Alumnos(0).IsCursoNull())
        Assert.Equal("b12", loaded.T_Inventario(0).Fecha_de_Registro)
        ' After loading one return with key 0, the next generated key is 1, so numbering continues
        ' from the loaded data.
        Assert.Equal(1, loaded.T_Entregas.AddT_EntregasRow("x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x").No_Entrega)
    End Sub

    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema)>
    <InlineData(SchemaSerializationMode.ExcludeSchema)>
    Public Sub XmlSerializerRoundTripsTheDataSet(mode As SchemaSerializationMode)
        Dim ds As New DataSet25()
        ' Both modes must round-trip; with ExcludeSchema the reader relies on the typed class's
        ' own table definitions.
        ds.SchemaSerializationMode = mode
        ds.T_Prestamos.AddT_PrestamosRow("p1", "p2", "p3", "p4", "p5", "p6", "p7", "p8", "p9", "p10", "p11", "p12", "p13")
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(DataSet25))
        Dim text As New StringWriter()
        serializer.Serialize(text, ds)
        Dim loaded = CType(serializer.Deserialize(New StringReader(text.ToString())), DataSet25)
        ' The loan keeps key 0 after deserialization, and the next add gets 1.
        Assert.Equal("p8", loaded.T_Prestamos.FindByNo_Prestamo(0).Nombre_del_Libro)
        Assert.Equal(1, loaded.T_Prestamos.AddT_PrestamosRow("x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x", "x").No_Prestamo)
    End Sub

    <Fact>
    Public Sub SchemaProvidersAddTheSchemaOnceAndNameTheTableType()
        Dim xs As New XmlSchemaSet()
        DataSet25.GetTypedDataSetSchema(xs)
        ' Called twice on the same set to check that the dataset schema is added only once, giving
        ' Count 1.
        DataSet25.GetTypedDataSetSchema(xs)
        Dim types = {DataSet25.T_AlumnosDataTable.GetTypedTableSchema(xs), DataSet25.T_EntregasDataTable.GetTypedTableSchema(xs),
                     DataSet25.T_InventarioDataTable.GetTypedTableSchema(xs), DataSet25.T_PrestamosDataTable.GetTypedTableSchema(xs)}
        Assert.Equal(1, xs.Count)
        ' Each table's schema type carries a fixed tableTypeName attribute equal to its nested
        ' DataTable class name.
        Assert.Equal({"T_AlumnosDataTable", "T_EntregasDataTable", "T_InventarioDataTable", "T_PrestamosDataTable"},
                     types.Select(Function(t) t.Attributes.OfType(Of XmlSchemaAttribute)().Single(Function(a) a.Name = "tableTypeName").FixedValue))
    End Sub

    <Fact>
    Public Sub CloneKeepsTheTypedSchemaAndCopyKeepsTheRows()
        Dim ds As New DataSet25()
        ds.SchemaSerializationMode = SchemaSerializationMode.ExcludeSchema
        ds.T_Alumnos.AddT_AlumnosRow("a1", "a2", "a3", "a4", "a5", "a6", "a7", "a8")
        ' Clone copies the structure and SchemaSerializationMode but no rows, while Copy also
        ' copies the rows.
        Dim clone = CType(ds.Clone(), DataSet25)
        Assert.Equal(SchemaSerializationMode.ExcludeSchema, clone.SchemaSerializationMode)
        ' The typed properties of the clone must point at the clone's own tables, not at the
        ' original's.
        Assert.Equal({clone.Tables("T_Alumnos"), clone.Tables("T_Entregas"), clone.Tables("T_Inventario"), clone.Tables("T_Prestamos")},
                     New DataTable() {clone.T_Alumnos, clone.T_Entregas, clone.T_Inventario, clone.T_Prestamos})
        Assert.Equal(0, clone.T_Alumnos.Count)
        Assert.Equal("a2", CType(ds.Copy(), DataSet25).T_Alumnos.FindByNo_Registro(0).Nombre_del_Alumno)
        ' A cloned single table stays typed and numbers its own rows from 0.
        Dim table = CType(ds.T_Inventario.Clone(), DataSet25.T_InventarioDataTable)
        table.AddT_InventarioRow("b1", "b2", "b3", "b4", "b5", "b6", "b7", "b8", "b9", "b10", "b11", "b12")
        Assert.Equal("b6", table.FindByNo_Registro(0).Materia)
    End Sub

    <Fact>
    Public Sub BinaryFormatterRoundTripsTheDataSetAndATable()
        Dim ds As New DataSet25()
        ds.T_Alumnos.AddT_AlumnosRow("a1", "a2", "a3", "a4", "a5", "a6", "a7", "a8")
        ds.T_Inventario.AddT_InventarioRow("b1", "b2", "b3", "b4", "b5", "b6", "b7", "b8", "b9", "b10", "b11", "b12")
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim stream As New MemoryStream()
        formatter.Serialize(stream, ds)
        ' Two objects go into one stream back to back and must be deserialized in the same order.
        formatter.Serialize(stream, ds.T_Inventario)
        stream.Position = 0
        Dim loaded = CType(formatter.Deserialize(stream), DataSet25)
        Dim table = CType(formatter.Deserialize(stream), DataSet25.T_InventarioDataTable)
        Assert.Equal("a3", loaded.T_Alumnos.FindByNo_Registro(0).RNE_del_Alumno)
        Assert.Equal("b7", table.FindByNo_Registro(0).Codigo_del_Libro)
    End Sub

    <Fact>
    Public Sub KeysAreReadOnlyAndUnique()
        Dim ds As New DataSet25()
        For Each table As DataTable In ds.Tables
            Dim row = table.Rows.Add()
            ' The key column is read-only once the row is in the table.
            Assert.Throws(Of ReadOnlyException)(Sub() row(0) = 5)
            Dim twin = table.NewRow()
            ' The twin reuses key 0, already held by the row above, so adding it breaks the unique
            ' key.
            twin(0) = 0
            Assert.Throws(Of ConstraintException)(Sub() table.Rows.Add(twin))
        Next
    End Sub

    <Fact>
    Public Sub TextLongerThan255CharactersIsRefused()
        Dim ds As New DataSet25()
        For Each table As DataTable In ds.Tables
            Dim row = table.Rows.Add()
            For Each column As DataColumn In table.Columns
                If column.Ordinal = 0 Then Continue For
                ' Every non-key column accepts 255 characters and refuses 256 with
                ' ArgumentException.
                row(column) = New String("x"c, 255)
                Assert.Throws(Of ArgumentException)(Sub() row(column) = New String("x"c, 256))
            Next
        Next
    End Sub

    <Fact>
    Public Sub RemovingATableLeavesOnlyItsTypedPropertyEmpty()
        Dim ds As New DataSet25()
        ' Removing a table from the collection makes its typed property return Nothing, while the
        ' other three still map to their tables.
        ds.Tables.Remove("T_Prestamos")
        Assert.Null(ds.T_Prestamos)
        Assert.Equal({ds.Tables("T_Alumnos"), ds.Tables("T_Entregas"), ds.Tables("T_Inventario")}, New DataTable() {ds.T_Alumnos, ds.T_Entregas, ds.T_Inventario})
    End Sub
End Class
