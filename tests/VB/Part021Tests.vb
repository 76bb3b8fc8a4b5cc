''' <summary>
''' Checks that part 021's salvaKardex copies the local movsinv rows whose exportado is null into
''' movsinv of the Part037Tests.Matriz database, tagged with the branch and device from cfd_datos,
''' and then marks them as exported; A3, already exported, is not copied.
''' </summary>
Public Class Part021Tests
    <Fact>
    Public Sub UnexportedMovesGoToTheRemoteMovsinvAndAreMarked()
        Dim cs = NuevaBase()
        ' A random branch keeps this run's rows apart in the shared remote database.
        Dim sucursal = "S" & Guid.NewGuid().ToString("N").ToUpper()
        Inserta(cs, "cfd_datos", "rfcAzure", sucursal, "iddispositivo", "D1")
        For Each articulo In {"A1", "A2"}
            Inserta(cs, "movsinv", "articulo", articulo, "cantidad", 2D, "f_movim", Now, "exportado", DBNull.Value)
        Next
        Inserta(cs, "movsinv", "articulo", "A3", "cantidad", 2D, "f_movim", Now, "exportado", 1)
        Dim proceso As Object = Activator.CreateInstance(Parte("021_part"))
        proceso.ConnectionString = cs
        proceso.sqlRemoto.SetConnection(Part037Tests.Matriz)
        Salida(Sub() proceso.salvaKardex())

        Dim remotos = Tabla(Part037Tests.Matriz, "SELECT articulo, dispositivo FROM movsinv WHERE sucursal = '" & sucursal & "' ORDER BY articulo")
        Assert.Equal({"A1", "A2"}, remotos.Rows.Cast(Of DataRow).Select(Function(r) r("articulo").ToString()))
        Assert.Equal("D1", remotos.Rows(0)("dispositivo"))
        Assert.Equal(0, Tabla(cs, "SELECT * FROM movsinv WHERE exportado IS NULL").Rows.Count)
    End Sub
End Class
