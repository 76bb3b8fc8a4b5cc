Public Class Part038Tests
    ''' <summary>A branch database with its business area (unique, since the head office is shared).</summary>
    Private Function Sucursal(area As String) As String
        Dim cs = NuevaBase()
        Inserta(cs, "cfd_datos", "areadenegocio", area, "iddispositivo", "D-" & area, "rfcAzure", "RFC")
        Inserta(cs, "econfig", "sucursal", "03")
        Return cs
    End Function

    Private Function Remoto(nombre As String, area As String) As DataTable
        Return Tabla(Part037Tests.Matriz, "SELECT * FROM " & nombre & " WHERE areadenegocio = '" & area & "'")
    End Function

    <Fact>
    Public Sub BranchDocumentsGoToTheHeadOfficeAndStateChangesFollow()
        Dim area = Guid.NewGuid().ToString("N")
        Dim cs = Sucursal(area)
        Inserta(cs, "usuarios", "usuario", "SUP", "nombre", "Supervisor")
        Dim venta = Inserta(cs, "ventas", "estado", "CO", "cierre", 0, "exportado", 0, "f_emision", Now, "usuario", "SUP", "importe", 10D, "serieDocumento", "A")
        Inserta(cs, "partvta", "venta", CInt(venta), "articulo", area, "observ", "Nuevo", "precio", 10D, "impuesto", 0D, "cantidad", 1D)
        Dim entrada = Inserta(cs, "entradas", "estado", "CO", "f_emision", Now, "usuario", "SUP")
        Inserta(cs, "entpart", "entrada", CInt(entrada), "articulo", area, "cantidad", 5D)
        Dim documento = Inserta(cs, "salidas", "estado", "CO", "f_emision", Now, "usuario", "SUP")
        Inserta(cs, "salpart", "salida", CInt(documento), "articulo", area, "cantidad", 2D)
        Inserta(cs, "flujo", "importe", 10D, "concepto", "CLIEN", "fecha", Now, "venta", CInt(venta))
        Inserta(cs, "movsinv", "articulo", area, "cantidad", 5D, "f_movim", Now, "usuario", "SUP")
        Inserta(cs, "detallepolizas", "cuenta", "1101", "cargo", 10D, "fechadenegocio", Now)
        ' A sale sent before and cancelled since: its state follows.
        Dim cancelada = Inserta(cs, "ventas", "estado", "CA", "cierre", 0, "exportado", 1, "f_emision", Now.AddDays(-2), "guid", "G" & area)
        Inserta(Part037Tests.Matriz, "ventas", "estado", "CO", "ventaremota", CInt(cancelada), "areadenegocio", area, "guid", "G" & area)

        Salida(Sub() Assert.Equal("", Ejecuta("ENVIAVENTAREMOTA", cs, "", IO.Path.GetTempPath())))

        Dim ventas = Tabla(Part037Tests.Matriz, "SELECT venta, ventaremota, estado, usuarionombre FROM ventas WHERE areadenegocio = '" & area & "' ORDER BY ventaremota")
        Assert.Equal({CInt(venta), CInt(cancelada)}, ventas.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ventaremota"))).OrderBy(Function(v) v))
        Dim nueva = ventas.Select("ventaremota = " & venta)(0)
        Assert.Equal("Supervisor", nueva("usuarionombre"))
        Assert.Equal("CA", ventas.Select("ventaremota = " & cancelada)(0)("estado"))
        Assert.Equal(CInt(nueva("venta")), CInt(Tabla(Part037Tests.Matriz, "SELECT venta FROM partvta WHERE articulo = '" & area & "'").Rows(0)(0)))
        Assert.Equal(1, Tabla(Part037Tests.Matriz, "SELECT * FROM prods WHERE articulo = '" & area & "'").Rows.Count)
        Dim entradaRemota = Remoto("entradas", area).Rows(0)("entrada")
        Assert.Equal(5D, CDec(Tabla(Part037Tests.Matriz, "SELECT cantidad FROM entpart WHERE entrada = " & entradaRemota).Rows(0)(0)))
        Dim salidaRemota = Remoto("salidas", area).Rows(0)("salida")
        Assert.Equal(2D, CDec(Tabla(Part037Tests.Matriz, "SELECT cantidad FROM salpart WHERE salida = " & salidaRemota).Rows(0)(0)))
        For Each t In {"flujo", "movsinv", "detallepolizas"}
            Assert.Equal(1, Remoto(t, area).Rows.Count)
        Next
        For Each t In {"ventas WHERE exportado = 0", "entradas WHERE exportado = 0", "salidas WHERE exportado = 0", "flujo WHERE exportado = 0", "movsinv WHERE exportado = 0", "detallepolizas WHERE exportado = 0", "ventas WHERE camestado = 0 AND estado = 'CA'"}
            Assert.Equal(0, Tabla(cs, "SELECT * FROM " & t).Rows.Count)
        Next
    End Sub

    <Fact>
    Public Sub JournalLineIsCheckedByItsRemoteIdNotByTheHeadOfficeId()
        Dim area = Guid.NewGuid().ToString("N")
        Dim cs = Sucursal(area)
        ' An earlier line of this branch holds head-office id N; the new local line has id N too.
        Dim id = Inserta(Part037Tests.Matriz, "detallepolizas", "cuenta", "1100", "areadenegocio", area, "idremoto", 0)
        Inserta(cs, "detallepolizas", "id", CInt(id), "cuenta", "1101", "cargo", 10D, "fechadenegocio", Now)
        Salida(Sub() Ejecuta("ENVIAVENTAREMOTA", cs))
        Assert.Equal("1101", Tabla(Part037Tests.Matriz, "SELECT cuenta FROM detallepolizas WHERE idremoto = " & id & " AND areadenegocio = '" & area & "'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub SaleSentAgainUpdatesTheHeadOfficeCopy()
        Dim area = Guid.NewGuid().ToString("N")
        Dim cs = Sucursal(area)
        Dim venta = Inserta(cs, "ventas", "estado", "CO", "cierre", 0, "exportado", 0, "f_emision", Now, "importe", 100D, "serieDocumento", "A", "guid", "G" & area)
        Salida(Sub() Ejecuta("ENVIAVENTAREMOTA", cs))
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        Assert.Equal("Ok.", sql.SQLExec("UPDATE ventas SET importe = 111, exportado = 0 WHERE venta = " & venta))
        Salida(Sub() Ejecuta("ENVIAVENTAREMOTA", cs))
        Assert.Equal({111D}, Remoto("ventas", area).Rows.Cast(Of DataRow).Select(Function(r) CDec(r("importe"))))
        Assert.Equal(1, CInt(Tabla(cs, "SELECT exportado FROM ventas").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub WithNoSalePendingTheOtherDocumentsStillReachTheHeadOffice()
        Dim area = Guid.NewGuid().ToString("N")
        Dim cs = Sucursal(area)
        Inserta(cs, "flujo", "importe", 25D, "concepto", "CLIEN", "fecha", Now)
        Salida(Sub() Ejecuta("ENVIAVENTAREMOTA", cs))
        Assert.Equal(25D, CDec(Remoto("flujo", area).Rows(0)("importe")))
    End Sub
End Class
