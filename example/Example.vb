''' <summary>
''' Builds one row in each of the four DataSet25 tables, feeding the student and book rows into a
''' loan and the loan into a return, then looks each row up again by its key and prints it. It ends
''' by writing the whole dataset with its schema to the file named by the first argument. It then
''' reads that file into a fresh DataSet25 and prints each table's row count.
''' </summary>
Module Example
    Sub Main(ByVal args() As String)
        Dim ds As DataSet25 = New DataSet25()
        Dim book As DataSet25.T_InventarioRow = ds.T_Inventario.AddT_InventarioRow( _
            "2026", "Don Quijote", "Cervantes", "Austral", "3", "Literatura", "L-001", "Bachillerato", "5", "A", "Ana", "01/03/2026")
        Dim student As DataSet25.T_AlumnosRow = ds.T_Alumnos.AddT_AlumnosRow( _
            "2026", "Luis Perez", "RNE-100", "Bachillerato", "5", "A", "Ana", "02/03/2026")
        ' Argument order must follow AddT_PrestamosRow: year, the five student fields, the five
        ' book fields, who handed it over, then the date.
        Dim loan As DataSet25.T_PrestamosRow = ds.T_Prestamos.AddT_PrestamosRow( _
            "2026", student.Nombre_del_Alumno, student.RNE_del_Alumno, student.Modalidad, student.Curso, student.Seccion, _
            book.Codigo_del_Libro, book.Nombre_del_Libro, book.Nombre_del_Autor, book.Editorial, book.Materia, "Ana", "10/03/2026")
        ' Unlike the loan, AddT_EntregasRow takes the RNE after Seccion, so the student fields are
        ' passed in a different order here.
        Dim entrega As DataSet25.T_EntregasRow = ds.T_Entregas.AddT_EntregasRow( _
            "2026", loan.Nombre_del_Alumno, loan.Modalidad, loan.Curso, loan.Seccion, loan.RNE_del_Alumno, _
            loan.Codigo_del_Libro, loan.Nombre_del_Libro, loan.Nombre_del_Autor, loan.Editorial, loan.Materia, "Ana", "24/03/2026")

        ' The key was assigned on add (0 for a fresh table), so this lookup returns the row just
        ' added.
        book = ds.T_Inventario.FindByNo_Registro(book.No_Registro)
        Console.WriteLine("Libro {0}: {1} ({2}), {3} ejemplares", book.No_Registro, book.Nombre_del_Libro, book.Codigo_del_Libro, book.Cantidad)
        student = ds.T_Alumnos.FindByNo_Registro(student.No_Registro)
        Console.WriteLine("Alumno {0}: {1} ({2}), {3} {4}", student.No_Registro, student.Nombre_del_Alumno, student.RNE_del_Alumno, student.Curso, student.Seccion)
        loan = ds.T_Prestamos.FindByNo_Prestamo(loan.No_Prestamo)
        Console.WriteLine("Prestamo {0}: {1} a {2}, el {3}", loan.No_Prestamo, loan.Nombre_del_Libro, loan.Nombre_del_Alumno, loan.Fecha_de_Prestamo)
        entrega = ds.T_Entregas.FindByNo_Entrega(entrega.No_Entrega)
        Console.WriteLine("Entrega {0}: {1} de {2}, el {3}", entrega.No_Entrega, entrega.Nombre_del_Libro, entrega.Nombre_del_Alumno, entrega.Fecha_de_Entrega)

        ' Main needs a writable file path as its first argument; WriteSchema embeds the table
        ' definitions alongside the rows.
        ds.WriteXml(args(0), XmlWriteMode.WriteSchema)
        Dim loaded As DataSet25 = New DataSet25()
        loaded.ReadXml(args(0))
        ' With one row added per table, each of the four tables should report 1 row after
        ' reloading.
        For Each table As DataTable In loaded.Tables
            Console.WriteLine("{0}: {1} fila(s)", table.TableName, table.Rows.Count)
        Next
    End Sub
End Module
