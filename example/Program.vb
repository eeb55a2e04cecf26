Imports System.Data
Imports Book_Provider

Module Program
    Sub Main()
        ' Fills each of the four tables with sample rows by position, so every argument list must
        ' follow its own Add method's parameter order; loan rows take the student code right after
        ' the name, while delivery rows take it after the section.
        Dim data As New DataSet19()
        data.T_Alumnos.AddT_AlumnosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "Secretaria", "2026-03-02")
        ' The returned row is kept so its generated key can be read later; as the second student
        ' it gets key 1.
        Dim luis = data.T_Alumnos.AddT_AlumnosRow("2026", "Luis Perez", "RNE-002", "Bachillerato", "2", "B", "Secretaria", "2026-03-02")
        data.T_Inventario.AddT_InventarioRow("2026", "Algebra", "Baldor", "Patria", "30", "Matematica", "MAT-01", "Bachillerato", "1", "A", "Biblioteca", "2026-02-20")
        data.T_Inventario.AddT_InventarioRow("2026", "Lengua 2", "Ruiz", "Santillana", "25", "Lengua", "LEN-02", "Bachillerato", "2", "B", "Biblioteca", "2026-02-20")
        data.T_Prestamos.AddT_PrestamosRow("2026", "Ana Gomez", "RNE-001", "Bachillerato", "1", "A", "MAT-01", "Algebra", "Baldor", "Patria", "Matematica", "Biblioteca", "2026-03-05")
        data.T_Entregas.AddT_EntregasRow("2026", "Luis Perez", "Bachillerato", "2", "B", "RNE-002", "LEN-02", "Lengua 2", "Ruiz", "Santillana", "Lengua", "Biblioteca", "2026-03-06")

        ' Looks the student up again by key, so the name printed comes through the table's
        ' primary-key lookup.
        Console.WriteLine("Student " & luis.No_Registro & ": " & data.T_Alumnos.FindByNo_Registro(luis.No_Registro).Nombre_del_Alumno)
        ' WriteSchema puts the table definitions ahead of the rows in the output.
        data.WriteXml(Console.Out, XmlWriteMode.WriteSchema)
        Console.WriteLine()
    End Sub
End Module
