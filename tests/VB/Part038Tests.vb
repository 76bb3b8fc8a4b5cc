''' <summary>
''' Tests 038's sender, which pushes a branch's sales, entries, exits, cash flows, inventory
''' movements and journal lines to a head office, tagged with the branch's business area. Some tests
''' run the whole ENVIAVENTAREMOTA program against the shared Matriz. Others create MainClass by
''' reflection through Proceso, point its sql and sqlRemoto at the branch and at a fresh head-office
''' database, and use Altera to change that head office so it refuses one table's rows. Each test
''' then reads both sides: what the head office took, and the branch's exportado flags, which stay 0
''' for anything refused so that a later run sends it whole.
''' </summary>
Public Class Part038Tests
    Public Sub New()
        ' Settings are loaded for each test instance before any part runs.
        Ajustes.Lee()
    End Sub

    ''' <summary>A branch database with its business area (unique, since the head office is shared).</summary>
    Private Function Sucursal(area As String) As String
        Dim cs = NuevaBase()
        ' The area is a new GUID, so this branch's rows can be told apart from every other run's
        ' rows in the shared head office.
        Inserta(cs, "cfd_datos", "areadenegocio", area, "iddispositivo", "D-" & area, "rfcAzure", "RFC")
        Inserta(cs, "econfig", "sucursal", "03")
        Return cs
    End Function

    Private Function Remoto(nombre As String, area As String) As DataTable
        ' Table name and area are joined straight into the SQL; the area filter keeps other runs'
        ' rows out.
        Return Tabla(Part037Tests.Matriz, "SELECT * FROM " & nombre & " WHERE areadenegocio = '" & area & "'")
    End Function

    ''' <summary>038's MainClass on a branch database and on a head office of the test's own (Main takes the one of the setting ConnectionStringCentral).</summary>
    Private Function Proceso(cs As String, matriz As String) As Object
        Dim p As Object = Activator.CreateInstance(Parte("038_part"))
        p.ConnectionString = cs
        ' Setting sql and sqlRemoto here skips Main, and with it the head office named in the
        ' settings.
        p.sql.SetConnection(cs)
        p.sqlRemoto.SetConnection(matriz)
        Return p
    End Function

    ''' <summary>Changes the test's head office, e.g. so that it refuses the rows of a table.</summary>
    Private Sub Altera(matriz As String, ParamArray sentencias() As String)
        Dim sql As New SQLServerTools
        sql.SetConnection(matriz)
        For Each s In sentencias
            ' Every statement must answer "Ok.", so a failed alteration stops the test here, not
            ' at a later and less clear assertion.
            Assert.Equal("Ok.", sql.SQLExec(s))
        Next
    End Sub

    Private Function Columna(cs As String, consulta As String) As String()
        ' Returns the first column of each row as text, in the order the query gives.
        Return Tabla(cs, consulta).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
    End Function

    <Fact>
    Public Sub BranchDocumentsGoToTheHeadOfficeAndStateChangesFollow()
        Dim area = Guid.NewGuid().ToString("N")
        Dim cs = Sucursal(area)
        Inserta(cs, "usuarios", "usuario", "SUP", "nombre", "Supervisor")
        ' The user's name, Supervisor, is expected to reach the head office as usuarionombre of
        ' the sale.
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

        ' The program runs on the branch and must answer the empty string.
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
        ' Afterwards nothing is left unexported, and no cancelled sale keeps camestado 0.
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
        ' The new line is found by idremoto equal to the local id and carries its own account,
        ' 1101.
        Assert.Equal("1101", Tabla(Part037Tests.Matriz, "SELECT cuenta FROM detallepolizas WHERE idremoto = " & id & " AND areadenegocio = '" & area & "'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub SaleSentAgainUpdatesTheHeadOfficeCopy()
        Dim area = Guid.NewGuid().ToString("N")
        Dim cs = Sucursal(area)
        Dim venta = Inserta(cs, "ventas", "estado", "CO", "cierre", 0, "exportado", 0, "f_emision", Now, "importe", 100D, "serieDocumento", "A", "guid", "G" & area)
        Inserta(cs, "partvta", "venta", CInt(venta), "articulo", area, "precio", 100D, "impuesto", 0D, "cantidad", 1D)
        Salida(Sub() Ejecuta("ENVIAVENTAREMOTA", cs))
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        ' Setting exportado back to 0 makes the sale go again; the head office updates its copy,
        ' found by the same guid, instead of adding a second one.
        Assert.Equal("Ok.", sql.SQLExec("UPDATE ventas SET importe = 111, exportado = 0 WHERE venta = " & venta))
        Salida(Sub() Ejecuta("ENVIAVENTAREMOTA", cs))
        Assert.Equal({111D}, Remoto("ventas", area).Rows.Cast(Of DataRow).Select(Function(r) CDec(r("importe"))))
        ' One head-office row with the new amount, and the branch flag set back to 1.
        Assert.Equal(1, CInt(Tabla(cs, "SELECT exportado FROM ventas").Rows(0)(0)))
        ' Its line stays with the head office's sale, not with the branch folio.
        Assert.Equal(Columna(Part037Tests.Matriz, "SELECT venta FROM ventas WHERE areadenegocio = '" & area & "'"),
                     Columna(Part037Tests.Matriz, "SELECT venta FROM partvta WHERE articulo = '" & area & "'"))
    End Sub

    <Fact>
    Public Sub ASaleWhoseLineIsRefusedIsUndoneAndTheNextSalesStillGo()
        Dim cs = Sucursal(Guid.NewGuid().ToString("N")), matriz = NuevaBase()
        ' Without the clave column every partvta insert at this head office fails.
        Altera(matriz, "ALTER TABLE partvta DROP COLUMN clave")
        ' Newest first: one sale goes, the next one's line is refused, the last one goes.
        Dim ventas = {Now, Now.AddHours(-1), Now.AddHours(-2)}.Select(Function(f) Inserta(cs, "ventas", "estado", "CO", "cierre", 0, "exportado", 0, "f_emision", f, "serieDocumento", "A")).ToArray()
        Inserta(cs, "partvta", "venta", CInt(ventas(1)), "articulo", "P1", "precio", 10D, "impuesto", 0D, "cantidad", 1D)
        Salida(Sub() Proceso(cs, matriz).RecibeVentaDeSucursal())
        ' Sales 0 and 2 arrive; the refused middle sale left no header behind.
        Assert.Equal({ventas(0), ventas(2)}, Columna(matriz, "SELECT ventasuc FROM ventas ORDER BY ventasuc"))
        ' Flags in sale order: 1, 0, 1.
        Assert.Equal({"1", "0", "1"}, Columna(cs, "SELECT exportado FROM ventas ORDER BY venta"))
    End Sub

    ''' <summary>
    ''' A document, movement or journal line that the head office refuses (its header or one of its lines) leaves
    ''' nothing there and stays unexported; the branch sends it again, whole, once the head office takes it.
    ''' </summary>
    <Fact>
    Public Sub DocumentsTheHeadOfficeRefusesStayUnexportedAndGoWholeLater()
        Dim cs = Sucursal(Guid.NewGuid().ToString("N")), matriz = NuevaBase()
        Dim entrada = Inserta(cs, "entradas", "estado", "CO", "f_emision", Now, "usuario", "SUP")
        Inserta(cs, "entpart", "entrada", CInt(entrada), "articulo", "P1", "cantidad", 5D)
        Dim documento = Inserta(cs, "salidas", "estado", "CO", "f_emision", Now, "usuario", "SUP")
        Inserta(cs, "salpart", "salida", CInt(documento), "articulo", "P1", "cantidad", 2D)
        Inserta(cs, "movsinv", "articulo", "P1", "cantidad", 5D, "f_movim", Now, "usuario", "SUP")
        Inserta(cs, "detallepolizas", "cuenta", "1101", "cargo", 10D, "fechadenegocio", Now)
        ' envia builds a new MainClass on each call and runs the four senders in this order.
        Dim envia = Sub()
                        Dim p = Proceso(cs, matriz)
                        Salida(Sub()
                                   p.EnviaEntradas()
                                   p.EnviaSalidas()
                                   p.EnviaMovsinv()
                                   p.EnviaPolizas()
                               End Sub)
                    End Sub
        Dim locales = "SELECT exportado FROM entradas UNION ALL SELECT exportado FROM salidas UNION ALL SELECT exportado FROM movsinv UNION ALL SELECT exportado FROM detallepolizas"

        ' First round: each header table loses a column the sender writes, so every document is
        ' refused.
        Altera(matriz, "ALTER TABLE entradas DROP COLUMN usuarionombre", "ALTER TABLE salidas DROP COLUMN usuarionombre",
               "ALTER TABLE movsinv DROP COLUMN donativo", "ALTER TABLE detallepolizas DROP COLUMN descripcion")
        envia()
        Assert.Empty(Columna(matriz, "SELECT articulo FROM entpart UNION ALL SELECT articulo FROM salpart"))
        ' No lines arrived, and all four flags stay 0.
        Assert.Equal({"0", "0", "0", "0"}, Columna(cs, locales))

        ' Second round: the headers are accepted again, but the line tables lose claveadd, so
        ' entries and exits are refused whole.
        Altera(matriz, "ALTER TABLE entradas ADD usuarionombre nvarchar(100)", "ALTER TABLE salidas ADD usuarionombre nvarchar(100)",
               "ALTER TABLE movsinv ADD donativo decimal(18,4)", "ALTER TABLE detallepolizas ADD descripcion nvarchar(200)",
               "ALTER TABLE entpart DROP COLUMN claveadd", "ALTER TABLE salpart DROP COLUMN claveadd")
        envia()
        Assert.Empty(Columna(matriz, "SELECT entrada FROM entradas UNION ALL SELECT salida FROM salidas"))
        ' The UNION ALL order is entradas, salidas, movsinv, detallepolizas: movements and journal
        ' lines, which have no line table, go through this time.
        Assert.Equal({"0", "0", "1", "1"}, Columna(cs, locales))

        Altera(matriz, "ALTER TABLE entpart ADD claveadd nvarchar(50)", "ALTER TABLE salpart ADD claveadd nvarchar(50)")
        envia()
        ' Third round: each entry and exit arrives with its lines, under the head office's own
        ' numbers.
        Assert.Equal(Columna(matriz, "SELECT entrada FROM entradas"), Columna(matriz, "SELECT entrada FROM entpart"))
        Assert.Equal(Columna(matriz, "SELECT salida FROM salidas"), Columna(matriz, "SELECT salida FROM salpart"))
        Assert.Equal({"1", "1", "1", "1"}, Columna(cs, locales))
        ' One row each: movements and journal lines already sent were not sent again.
        Assert.Equal({"1", "1"}, Columna(matriz, "SELECT COUNT(*) FROM movsinv UNION ALL SELECT COUNT(*) FROM detallepolizas"))
    End Sub

    <Fact>
    Public Sub OlderSaleSenderLeavesNothingOfARefusedSaleAndSendsItWholeLater()
        Dim cs = Sucursal(Guid.NewGuid().ToString("N")), matriz = NuevaBase()
        Dim venta = Inserta(cs, "ventas", "estado", "CO", "cierre", 0, "exportado", 0, "f_emision", Now, "serieDocumento", "A")
        Inserta(cs, "partvta", "venta", CInt(venta), "articulo", "P1", "precio", 10D, "impuesto", 0D, "cantidad", 1D)
        ' The older sender is held to the same rule: a refused header or line leaves nothing
        ' behind.
        Dim envia = Sub() Salida(Sub() Proceso(cs, matriz).RecibeVentaDeSucursalOld())
        Altera(matriz, "ALTER TABLE ventas DROP COLUMN usuarionombre")
        envia()
        Assert.Empty(Columna(matriz, "SELECT venta FROM partvta"))
        Altera(matriz, "ALTER TABLE ventas ADD usuarionombre nvarchar(100)", "ALTER TABLE partvta DROP COLUMN clave")
        envia()
        Assert.Empty(Columna(matriz, "SELECT venta FROM ventas"))
        ' The sale's line was refused, so its header was undone too and the sale stays pending.
        Assert.Equal({"0"}, Columna(cs, "SELECT exportado FROM ventas"))
        Altera(matriz, "ALTER TABLE partvta ADD clave nvarchar(50)")
        envia()
        Assert.Equal(Columna(matriz, "SELECT venta FROM ventas"), Columna(matriz, "SELECT venta FROM partvta"))
        Assert.Equal({"1"}, Columna(cs, "SELECT exportado FROM ventas"))
    End Sub

    <Fact>
    Public Sub MovesWithoutAGuidKeepTheirOwnRowsAtTheHeadOffice()
        Dim cs = Sucursal(Guid.NewGuid().ToString("N")), matriz = NuevaBase()
        For Each articulo In {"A1", "A2"}
            ' Two moves with exportado null and no guid.
            Inserta(cs, "movsinv", "articulo", articulo, "cantidad", 2D, "f_movim", Now, "exportado", DBNull.Value)
        Next
        Salida(Sub() Proceso(cs, matriz).salvaKardex())
        ' Each move keeps its own row at the head office; neither is merged into the other.
        Assert.Equal({"A1", "A2"}, Columna(matriz, "SELECT articulo FROM movsinv ORDER BY articulo"))
    End Sub

    <Fact>
    Public Sub WithNoSalePendingTheOtherDocumentsStillReachTheHeadOffice()
        Dim area = Guid.NewGuid().ToString("N")
        Dim cs = Sucursal(area)
        ' A cash flow row with no sale pending at all.
        Inserta(cs, "flujo", "importe", 25D, "concepto", "CLIEN", "fecha", Now)
        Salida(Sub() Ejecuta("ENVIAVENTAREMOTA", cs))
        ' The flow still reaches the head office with its amount.
        Assert.Equal(25D, CDec(Remoto("flujo", area).Rows(0)("importe")))
    End Sub
End Class
