Imports System.Data
Imports Book_Provider
Imports Xunit

''' <summary>
''' Checks the column rules the typed tables enforce: missing values, text length, and unique keys
''' that cannot be changed.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub EmptyFieldsAreNullAndCannotBeRead()
        Dim data As New DataSet19()
        ' Passing Nothing stores a null; the typed getter then throws StrongTypingException naming
        ' the column and table, so callers must test IsNombre_del_AlumnoNull first.
        Dim student = data.T_Alumnos.AddT_AlumnosRow("2026", Nothing, "RNE-001", "Bachillerato", "1", "A", "Secretaria", "2026-03-02")
        Assert.True(student.IsNombre_del_AlumnoNull())
        Dim e = Assert.Throws(Of StrongTypingException)(Function() student.Nombre_del_Alumno)
        Assert.Contains("'Nombre_del_Alumno' in table 'T_Alumnos'", e.Message)
        Assert.False(student.IsRNE_del_AlumnoNull())
        ' A value that was set can be cleared back to null through the matching Set...Null method.
        student.SetRNE_del_AlumnoNull()
        Assert.True(student.IsRNE_del_AlumnoNull())

        ' The same null rule holds for the inventory count column.
        Dim book = data.T_Inventario.AddT_InventarioRow("2026", "Algebra", "Baldor", "Patria", Nothing, "Matematica", "MAT-01", "Bachillerato", "1", "A", "Biblioteca", "2026-02-20")
        Assert.True(book.IsCantidadNull())
        e = Assert.Throws(Of StrongTypingException)(Function() book.Cantidad)
        Assert.Contains("'Cantidad' in table 'T_Inventario'", e.Message)
        book.SetCodigo_del_LibroNull()
        Assert.True(book.IsCodigo_del_LibroNull())

        ' Loans follow it too, here for the column naming who handed the book out.
        Dim loan = data.T_Prestamos.AddT_PrestamosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", Nothing, "2026-03-05")
        Assert.True(loan.IsEntregado_porNull())
        e = Assert.Throws(Of StrongTypingException)(Function() loan.Entregado_por)
        Assert.Contains("'Entregado_por' in table 'T_Prestamos'", e.Message)
        loan.SetFecha_de_PrestamoNull()
        Assert.True(loan.IsFecha_de_PrestamoNull())

        ' Deliveries follow it as well, for the column naming who received the book.
        Dim delivery = data.T_Entregas.AddT_EntregasRow("2026", "Ana Gomez", "Bachillerato", "1", "A", "RNE-001", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", Nothing, "2026-03-06")
        Assert.True(delivery.IsRecibido_porNull())
        e = Assert.Throws(Of StrongTypingException)(Function() delivery.Recibido_por)
        Assert.Contains("'Recibido_por' in table 'T_Entregas'", e.Message)
        delivery.SetFecha_de_EntregaNull()
        Assert.True(delivery.IsFecha_de_EntregaNull())
    End Sub

    <Fact>
    Public Sub TextsOver255CharactersAreRefused()
        Dim data As New DataSet19()
        ' The limit is 255 characters: exactly 255 is accepted, 256 is refused.
        Dim longest = New String("x"c, 255)
        Dim tooLong = longest & "x"
        Assert.Throws(Of ArgumentException)(Function() data.T_Alumnos.AddT_AlumnosRow("2026", tooLong, "RNE-001", "Bachillerato", "1", "A", "Secretaria", "2026-03-02"))
        ' A refused add leaves no half-added row behind.
        Assert.Equal(0, data.T_Alumnos.Count)
        Dim student = data.T_Alumnos.AddT_AlumnosRow("2026", longest, "RNE-001", "Bachillerato", "1", "A", "Secretaria", "2026-03-02")
        Assert.Equal(longest, student.Nombre_del_Alumno)

        Dim book = data.T_Inventario.AddT_InventarioRow("2026", "Algebra", "Baldor", "Patria", "30", "Matematica", "MAT-01", "Bachillerato", "1", "A", "Biblioteca", "2026-02-20")
        ' The limit also applies when setting a field on a row already in the table, and the old
        ' value is kept.
        Assert.Throws(Of ArgumentException)(Sub() book.Codigo_del_Libro = tooLong)
        Assert.Equal("MAT-01", book.Codigo_del_Libro)

        Dim loan = data.T_Prestamos.AddT_PrestamosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-05")
        ' Loans refuse the over-long text in the same way and keep their old value.
        Assert.Throws(Of ArgumentException)(Sub() loan.Nombre_del_Libro = tooLong)
        Assert.Equal("Algebra", loan.Nombre_del_Libro)

        Dim delivery = data.T_Entregas.AddT_EntregasRow("2026", "Ana Gomez", "Bachillerato", "1", "A", "RNE-001", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-06")
        ' So do deliveries, leaving the previous subject unchanged.
        Assert.Throws(Of ArgumentException)(Sub() delivery.Materia = tooLong)
        Assert.Equal("Matematica", delivery.Materia)
    End Sub

    <Fact>
    Public Sub KeysAreUniqueAndCannotChange()
        Dim data As New DataSet19()
        Dim student = data.T_Alumnos.AddT_AlumnosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "Secretaria", "2026-03-02")
        ' NewT_AlumnosRow makes a detached row, and its key can still be assigned; only adding it
        ' with a duplicate key fails.
        Dim twin = data.T_Alumnos.NewT_AlumnosRow()
        twin.No_Registro = student.No_Registro
        Assert.Throws(Of ConstraintException)(Sub() data.T_Alumnos.AddT_AlumnosRow(twin))
        ' Once a row is in the table its key is read-only, and the failed write leaves it at 0.
        Assert.Throws(Of ReadOnlyException)(Sub() student.No_Registro = 5)
        Assert.Equal(0, student.No_Registro)

        Dim book = data.T_Inventario.AddT_InventarioRow("2026", "Algebra", "Baldor", "Patria", "30", "Matematica", "MAT-01", "Bachillerato", "1", "A", "Biblioteca", "2026-02-20")
        Dim bookTwin = data.T_Inventario.NewT_InventarioRow()
        ' Inventory rows follow the same two rules: no duplicate key on add, no key change
        ' afterwards.
        bookTwin.No_Registro = book.No_Registro
        Assert.Throws(Of ConstraintException)(Sub() data.T_Inventario.AddT_InventarioRow(bookTwin))
        Assert.Throws(Of ReadOnlyException)(Sub() book.No_Registro = 5)

        Dim loan = data.T_Prestamos.AddT_PrestamosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-05")
        Dim loanTwin = data.T_Prestamos.NewT_PrestamosRow()
        ' Loans keep the same rules for their loan number.
        loanTwin.No_Prestamo = loan.No_Prestamo
        Assert.Throws(Of ConstraintException)(Sub() data.T_Prestamos.AddT_PrestamosRow(loanTwin))
        Assert.Throws(Of ReadOnlyException)(Sub() loan.No_Prestamo = 5)

        Dim delivery = data.T_Entregas.AddT_EntregasRow("2026", "Ana Gomez", "Bachillerato", "1", "A", "RNE-001", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-06")
        Dim deliveryTwin = data.T_Entregas.NewT_EntregasRow()
        ' So do deliveries, for their delivery number.
        deliveryTwin.No_Entrega = delivery.No_Entrega
        Assert.Throws(Of ConstraintException)(Sub() data.T_Entregas.AddT_EntregasRow(deliveryTwin))
        Assert.Throws(Of ReadOnlyException)(Sub() delivery.No_Entrega = 5)
    End Sub
End Class
