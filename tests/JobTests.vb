Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Book_Provider
Imports Xunit

''' <summary>
''' Exercises the typed dataset's everyday work: adding, finding, editing and removing rows, change
''' events, XML files, serializers and copies.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Builds a fresh dataset with exactly one row per table, so every generated key is 0;
    ''' AssertLendingRows depends on that.
    ''' </summary>
    Private Shared Function Lending() As DataSet19
        Dim data As New DataSet19()
        data.T_Alumnos.AddT_AlumnosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "Secretaria", "2026-03-02")
        data.T_Inventario.AddT_InventarioRow("2026", "Algebra", "Baldor", "Patria", "30", "Matematica", "MAT-01", "Bachillerato", "1", "A", "Biblioteca", "2026-02-20")
        data.T_Prestamos.AddT_PrestamosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-05")
        data.T_Entregas.AddT_EntregasRow("2026", "Ana Gomez", "Bachillerato", "1", "A", "RNE-001", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-06")
        Return data
    End Function

    ''' <summary>
    ''' Reads one field from each table by key 0, so a round trip passes only if the generated keys
    ''' survived as well as the values.
    ''' </summary>
    Private Shared Sub AssertLendingRows(data As DataSet19)
        Assert.Equal("Ana Gomez", data.T_Alumnos.FindByNo_Registro(0).Nombre_del_Alumno)
        Assert.Equal("MAT-01", data.T_Inventario.FindByNo_Registro(0).Codigo_del_Libro)
        Assert.Equal("2026-03-05", data.T_Prestamos.FindByNo_Prestamo(0).Fecha_de_Prestamo)
        Assert.Equal("RNE-001", data.T_Entregas.FindByNo_Entrega(0).RNE_del_Alumno)
    End Sub

    <Fact>
    Public Sub RegistersStudents()
        Dim students = New DataSet19().T_Alumnos
        Dim ana = students.AddT_AlumnosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "Secretaria", "2026-03-02")
        Dim luis = students.AddT_AlumnosRow("2025", "Luis Perez", "RNE-002", "Media", "2", "B", "Direccion", "2026-03-03")
        ' Keys are generated per table, starting at 0 and rising by 1 for each added row.
        Assert.Equal(0, ana.No_Registro)
        Assert.Equal(1, luis.No_Registro)

        ' The lookup hands back the very row object that was added, not a copy, which is why the
        ' later edit through it shows up in the table.
        Dim found = students.FindByNo_Registro(1)
        Assert.Same(luis, found)
        Assert.Equal({"2025", "Luis Perez", "RNE-002", "Media", "2", "B", "Direccion", "2026-03-03"},
                     {found.Anio_Electivo, found.Nombre_del_Alumno, found.RNE_del_Alumno, found.Modalidad,
                      found.Curso, found.Seccion, found.Registrado_por, found.Fecha_de_Registro})
        found.Seccion = "C"
        Assert.Equal("C", students.FindByNo_Registro(1).Seccion)

        ' Removing a row does not renumber the others: key 0 is gone, and the remaining row keeps
        ' key 1 but moves to index 0.
        students.RemoveT_AlumnosRow(ana)
        Assert.Null(students.FindByNo_Registro(0))
        Assert.Same(luis, students(0))
    End Sub

    <Fact>
    Public Sub KeepsTheInventory()
        Dim books = New DataSet19().T_Inventario
        Dim algebra = books.AddT_InventarioRow("2026", "Algebra", "Baldor", "Patria", "30", "Matematica", "MAT-01", "Bachillerato", "1", "A", "Biblioteca", "2026-02-20")
        books.AddT_InventarioRow("2026", "Lengua 2", "Ruiz", "Santillana", "25", "Lengua", "LEN-02", "Media", "2", "B", "Direccion", "2026-02-21")

        Dim found = books.FindByNo_Registro(1)
        Assert.Equal({"2026", "Lengua 2", "Ruiz", "Santillana", "25", "Lengua", "LEN-02", "Media", "2", "B", "Direccion", "2026-02-21"},
                     {found.Anio_Electivo, found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Cantidad, found.Materia,
                      found.Codigo_del_Libro, found.Modalidad, found.Curso, found.Seccion, found.Registrado_por, found.Fecha_de_Registro})
        ' Cantidad is a text column, so a changed stock count is stored as the string "24".
        found.Cantidad = "24"
        Assert.Equal("24", books.FindByNo_Registro(1).Cantidad)

        books.RemoveT_InventarioRow(algebra)
        Assert.Null(books.FindByNo_Registro(0))
        Assert.Equal("LEN-02", books(0).Codigo_del_Libro)
    End Sub

    <Fact>
    Public Sub RecordsLoans()
        Dim loans = New DataSet19().T_Prestamos
        Dim first = loans.AddT_PrestamosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-05")
        loans.AddT_PrestamosRow("2025", "Luis Perez", "RNE-002", "Media", "2", "B", "LEN-02", "Lengua 2", "Ruiz", "Santillana", "Lengua", "Direccion", "2026-03-07")

        Dim found = loans.FindByNo_Prestamo(1)
        Assert.Equal({"2025", "Luis Perez", "RNE-002", "Media", "2", "B", "LEN-02", "Lengua 2", "Ruiz", "Santillana", "Lengua", "Direccion", "2026-03-07"},
                     {found.Anio_Electivo, found.Nombre_del_Alumno, found.RNE_del_Alumno, found.Modalidad, found.Curso, found.Seccion, found.Codigo_del_Libro,
                      found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Materia, found.Entregado_por, found.Fecha_de_Prestamo})
        found.Entregado_por = "Secretaria"
        Assert.Equal("Secretaria", loans.FindByNo_Prestamo(1).Entregado_por)

        ' As with students, the surviving loan keeps key 1 after the first one is removed.
        loans.RemoveT_PrestamosRow(first)
        Assert.Null(loans.FindByNo_Prestamo(0))
        Assert.Equal(1, loans(0).No_Prestamo)
    End Sub

    <Fact>
    Public Sub RecordsDeliveries()
        Dim deliveries = New DataSet19().T_Entregas
        Dim first = deliveries.AddT_EntregasRow("2026", "Ana Gomez", "Bachillerato", "1", "A", "RNE-001", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-06")
        deliveries.AddT_EntregasRow("2025", "Luis Perez", "Media", "2", "B", "RNE-002", "LEN-02", "Lengua 2", "Ruiz", "Santillana", "Lengua", "Direccion", "2026-03-08")

        Dim found = deliveries.FindByNo_Entrega(1)
        Assert.Equal({"2025", "Luis Perez", "Media", "2", "B", "RNE-002", "LEN-02", "Lengua 2", "Ruiz", "Santillana", "Lengua", "Direccion", "2026-03-08"},
                     {found.Anio_Electivo, found.Nombre_del_Alumno, found.Modalidad, found.Curso, found.Seccion, found.RNE_del_Alumno, found.Codigo_del_Libro,
                      found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Materia, found.Recibido_por, found.Fecha_de_Entrega})
        found.Recibido_por = "Secretaria"
        Assert.Equal("Secretaria", deliveries.FindByNo_Entrega(1).Recibido_por)

        ' Deliveries follow the same rule: removal leaves the other row's key unchanged.
        deliveries.RemoveT_EntregasRow(first)
        Assert.Null(deliveries.FindByNo_Entrega(0))
        Assert.Equal(1, deliveries(0).No_Entrega)
    End Sub

    <Fact>
    Public Sub TellsOfChanges()
        Dim loans = New DataSet19().T_Prestamos
        Dim seen As New List(Of String)
        Dim rows As New List(Of DataSet19.T_PrestamosRow)
        ' Both lists are captured, so each handler logs the event name with its action and the row
        ' that the event carried.
        Dim record = Sub(name As String, e As DataSet19.T_PrestamosRowChangeEvent)
                         seen.Add(name & " " & e.Action.ToString())
                         rows.Add(e.Row)
                     End Sub
        AddHandler loans.T_PrestamosRowChanging, Sub(s, e) record("Changing", e)
        AddHandler loans.T_PrestamosRowChanged, Sub(s, e) record("Changed", e)
        AddHandler loans.T_PrestamosRowDeleting, Sub(s, e) record("Deleting", e)
        AddHandler loans.T_PrestamosRowDeleted, Sub(s, e) record("Deleted", e)

        ' Adding, editing one field and deleting produce three Changing/Changed-style pairs, in
        ' that order, with actions Add, Change and Delete.
        Dim loan = loans.AddT_PrestamosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-05")
        loan.Materia = "Algebra"
        loan.Delete()

        Assert.Equal({"Changing Add", "Changed Add", "Changing Change", "Changed Change", "Deleting Delete", "Deleted Delete"}, seen)
        ' Every one of the six events carries the same row instance.
        Assert.All(rows, Sub(r) Assert.Same(loan, r))
    End Sub

    <Fact>
    Public Sub SavesToAndLoadsFromAnXmlFile()
        ' GetTempFileName creates the file, and the Finally block deletes it even when an
        ' assertion fails.
        Dim path = System.IO.Path.GetTempFileName()
        Try
            Dim data = Lending()
            ' The second student gets key 1, which must still be findable after the reload.
            data.T_Alumnos.AddT_AlumnosRow("2026", "Luis Perez", "RNE-002", "Media", "2", "B", "Secretaria", "2026-03-03")
            data.WriteXml(path, XmlWriteMode.WriteSchema)

            Dim loaded As New DataSet19()
            loaded.ReadXml(path)
            AssertLendingRows(loaded)
            Assert.Equal("Luis Perez", loaded.T_Alumnos.FindByNo_Registro(1).Nombre_del_Alumno)
            ' After loading keys 0 and 1, the key counter continues past the highest loaded value,
            ' so the next student gets 2 rather than clashing with 0.
            Assert.Equal(2, loaded.T_Alumnos.AddT_AlumnosRow("2026", "Eva Ruiz", "RNE-003", "Media", "3", "A", "Secretaria", "2026-03-04").No_Registro)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub PassesThroughSerializers()
        ' Each serializer gets its own fresh Lending dataset and must give back the same key-0
        ' rows.
        Dim xml As New XmlSerializer(GetType(DataSet19))
        Dim text As New StringWriter()
        xml.Serialize(text, Lending())
        AssertLendingRows(CType(xml.Deserialize(New StringReader(text.ToString())), DataSet19))

        Dim contract As New DataContractSerializer(GetType(DataSet19))
        Dim stream As New MemoryStream()
        contract.WriteObject(stream, Lending())
        ' WriteObject leaves the stream at its end, so it is rewound before reading; the binary
        ' pass below does the same.
        stream.Position = 0
        AssertLendingRows(CType(contract.ReadObject(stream), DataSet19))

#Disable Warning SYSLIB0011
        Dim binary As New BinaryFormatter()
        stream = New MemoryStream()
        binary.Serialize(stream, Lending())
        stream.Position = 0
        AssertLendingRows(CType(binary.Deserialize(stream), DataSet19))
#Enable Warning SYSLIB0011

        ' Asking for the dataset schema twice and then for each table's schema must still leave
        ' one schema in the set, so repeated calls do not add duplicates for the same namespace.
        Dim schemas As New XmlSchemaSet()
        DataSet19.GetTypedDataSetSchema(schemas)
        DataSet19.GetTypedDataSetSchema(schemas)
        DataSet19.T_AlumnosDataTable.GetTypedTableSchema(schemas)
        DataSet19.T_EntregasDataTable.GetTypedTableSchema(schemas)
        DataSet19.T_InventarioDataTable.GetTypedTableSchema(schemas)
        DataSet19.T_PrestamosDataTable.GetTypedTableSchema(schemas)
        Assert.Equal(1, schemas.Count)
        Assert.True(schemas.Contains("http://tempuri.org/DataSet19.xsd"))
    End Sub

    <Fact>
    Public Sub CopiesTheDataset()
        Dim data = Lending()
        ' Clone copies only the structure, so the new dataset starts with no loans and rows added
        ' to it leave the source's single loan alone.
        Dim empty = CType(data.Clone(), DataSet19)
        Assert.Equal(0, empty.T_Prestamos.Count)
        empty.T_Prestamos.AddT_PrestamosRow("2026", "Luis Perez", "RNE-002", "Media", "2", "B", "LEN-02", "Lengua 2", "Ruiz", "Santillana", "Lengua", "Direccion", "2026-03-07")
        Assert.Equal("Lengua 2", empty.T_Prestamos(0).Nombre_del_Libro)
        Assert.Equal(1, data.T_Prestamos.Count)
        ' The typed property and a lookup by table name return the same table object.
        Assert.Same(empty.T_Prestamos, empty.Tables("T_Prestamos"))

        ' Copy brings structure and rows, yet the copied rows are distinct objects from the
        ' source's.
        Dim copy = CType(data.Copy(), DataSet19)
        AssertLendingRows(copy)
        Assert.NotSame(data.T_Alumnos.FindByNo_Registro(0), copy.T_Alumnos.FindByNo_Registro(0))

        ' After the table is taken out of the collection the typed property returns Nothing, while
        ' the other tables keep working.
        copy.Tables.Remove("T_Entregas")
        Assert.Null(copy.T_Entregas)
        Assert.Equal("Ana Gomez", copy.T_Alumnos.FindByNo_Registro(0).Nombre_del_Alumno)
    End Sub
End Class
