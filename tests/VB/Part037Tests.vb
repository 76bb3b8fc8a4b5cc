''' <summary>
''' Tests 037's transfer of closed branch sales to the head office Matriz. Proceso loads the
''' settings, creates the part by reflection with the branch connection string and runs Main;
''' RecibeVentaDeSucursal then copies the sales. Each test seeds a fresh branch database and tags
''' its rows with a new GUID as client or article, so they can be found in the shared head office,
''' then reads both sides. The last two tests plant a unique index on one side so that one sale
''' fails, and check that this sale is rolled back while the others still go and are marked
''' exported.
''' </summary>
Public Class Part037Tests
    ''' <summary>The head office that 037 and 038 name (pos-server.example / servidor-central.example, port 53800).</summary>
    Public Const Matriz As String = "Data Source=127.0.0.1,53800;Initial Catalog=C:\MyBusinessDatabase\MyBusinessPOS2016.mdf;User ID=sa;Password=pos"

    ''' <summary>037 as the host starts it on the branch database cs (the head office comes from the settings).</summary>
    Private Function Proceso(cs As String) As Object
        ' Main takes the head office from the settings, so they are loaded before it runs.
        Ajustes.Lee()
        Dim p As Object = Activator.CreateInstance(Parte("037_part"))
        p.ConnectionString = cs
        p.Main()
        Return p
    End Function

    Private Function Ventasuc(cliente As String) As Integer()
        ' Head-office copies keep the branch sale number in ventasuc; sorting lets the result
        ' compare directly with an expected array.
        Return Tabla(Matriz, "SELECT ventasuc FROM ventas WHERE cliente = '" & cliente & "' ORDER BY ventasuc").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub ClosedSalesGoToTheHeadOfficeWithClientProductAndLines()
        Dim cs = NuevaBase()
        Dim clave = Guid.NewGuid().ToString("N")
        Inserta(cs, "clients", "cliente", clave, "nombre", "Cliente " & clave)
        Dim venta = Inserta(cs, "ventas", "cliente", clave, "estado", "CO", "cierre", 0, "exportado", 0, "importe", 100D, "impuesto", 16D, "sucursal", "03", "serieDocumento", " A ")
        ' A pending sale (estado PE) is not sent; the last assertion shows its exportado stays 0.
        Dim abierta = Inserta(cs, "ventas", "cliente", clave, "estado", "PE", "cierre", 0, "exportado", 0)
        Inserta(cs, "partvta", "venta", CInt(venta), "articulo", clave, "observ", "Producto " & clave, "precio", 100D, "cantidad", 1D, "impuesto", 16D)
        Salida(Sub() Proceso(cs).RecibeVentaDeSucursal())

        Dim remota = Tabla(Matriz, "SELECT venta, ventasuc, serieDocumento, importe FROM ventas WHERE cliente = '" & clave & "'")
        Assert.Equal(1, remota.Rows.Count)
        Assert.Equal(CInt(venta), CInt(remota.Rows(0)("ventasuc")))
        ' The branch code from sucursal and the trimmed series are joined as "03 : A".
        Assert.Equal("03 : A", remota.Rows(0)("serieDocumento"))
        Dim lineas = Tabla(Matriz, "SELECT venta FROM partvta WHERE articulo = '" & clave & "'")
        ' The line points to the head office's new sale number, not to the branch one.
        Assert.Equal(CInt(remota.Rows(0)("venta")), CInt(lineas.Rows(0)("venta")))
        Dim producto = Tabla(Matriz, "SELECT descrip, impuesto FROM prods WHERE articulo = '" & clave & "'").Rows(0)
        Assert.Equal("Producto " & clave, producto("descrip"))
        ' A line with impuesto 16 gives the new head-office product the tax "IVA".
        Assert.Equal("IVA", producto("impuesto"))
        Assert.Equal(1, Tabla(Matriz, "SELECT * FROM clients WHERE cliente = '" & clave & "'").Rows.Count)
        Assert.Equal(1, CInt(Tabla(cs, "SELECT exportado FROM ventas WHERE venta = " & venta).Rows(0)(0)))
        Assert.Equal(0, CInt(Tabla(cs, "SELECT exportado FROM ventas WHERE venta = " & abierta).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub ASaleRefusedByTheHeadOfficeIsRolledBackAndTheNextOnesStillGo()
        Dim cs = NuevaBase()
        Dim clave = Guid.NewGuid().ToString("N")
        ' The head office refuses the line of the second sale: its article is unique there and taken.
        Inserta(Matriz, "partvta", "articulo", "X" & clave)
        Dim central As New SQLServerTools
        central.SetConnection(Matriz)
        ' The filtered unique index covers only the pre-inserted article X plus clave, so only the
        ' middle sale's line collides.
        Assert.Equal("Ok.", central.SQLExec("CREATE UNIQUE INDEX partvta_" & clave & " ON partvta (articulo) WHERE articulo = 'X" & clave & "'"))
        Dim ventas = {clave, "X" & clave, clave}.Select(Function(articulo)
                                                             Dim v = Inserta(cs, "ventas", "cliente", clave, "estado", "CO", "cierre", 0, "exportado", 0)
                                                             Inserta(cs, "partvta", "venta", CInt(v), "articulo", articulo, "cantidad", 1D, "impuesto", 0D)
                                                             Return CInt(v)
                                                         End Function).ToArray()
        Salida(Sub() Proceso(cs).RecibeVentaDeSucursal())
        ' The index is dropped straight after the run, so the shared head office accepts that
        ' article again for later runs.
        central.SQLExec("DROP INDEX partvta_" & clave)

        ' The first and third sales are there; the second left nothing behind and stays pending.
        Assert.Equal({ventas(0), ventas(2)}, Ventasuc(clave))
        ' Exported flags in sale order are 1, 0, 1: the refused sale stays pending.
        Assert.Equal({1, 0, 1}, ventas.Select(Function(v) CInt(Tabla(cs, "SELECT exportado FROM ventas WHERE venta = " & v).Rows(0)(0))))
    End Sub

    <Fact>
    Public Sub ASaleWhoseExportMarkFailsIsRolledBackAndTheNextOneIsCommitted()
        Dim cs = NuevaBase()
        Dim clave = Guid.NewGuid().ToString("N")
        ' The branch refuses the mark of the first sale: an exported row holds the same unique place.
        Dim exportada = Inserta(cs, "ventas", "estado", "PE", "cierre", 0, "exportado", 1)
        Dim primera = Inserta(cs, "ventas", "cliente", clave, "estado", "CO", "cierre", 0, "exportado", 0)
        Dim segunda = Inserta(cs, "ventas", "cliente", clave, "estado", "CO", "cierre", 0, "exportado", 0)
        Dim sucursal As New SQLServerTools
        sucursal.SetConnection(cs)
        ' The index covers only the already exported row and the first sale, so setting the first
        ' sale's exportado to 1 collides while the second's does not.
        Assert.Equal("Ok.", sucursal.SQLExec("CREATE UNIQUE INDEX ventas_marca ON ventas (exportado) WHERE venta IN (" & exportada & ", " & primera & ")"))

        Dim texto = Salida(Sub() Proceso(cs).RecibeVentaDeSucursal())
        ' No "importada" line for the first sale: its head-office copy is undone together with the
        ' failed mark.
        Assert.DoesNotContain("importada: " & primera, texto)
        ' Only the second sale reached the head office.
        Assert.Equal({CInt(segunda)}, Ventasuc(clave))
        Assert.Equal(1, CInt(Tabla(cs, "SELECT exportado FROM ventas WHERE venta = " & segunda).Rows(0)(0)))
    End Sub
End Class
