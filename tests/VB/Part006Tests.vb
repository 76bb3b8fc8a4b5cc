''' <summary>
''' Checks the upload of unsent sales. SALVAVENTASAZURE reads ventas and their partvta lines from a
''' new POS database, together with econfig, usuarios, impuestos and prods. It writes
''' ventasacumuladas and partidasacumuladas rows to the cloud account named in cfd_datos, then
''' stamps statusazure with "Ok.". The tests read the results back through a cloud session from
''' Sesion(cuenta). The last test calls salvaVentaEnAzure directly, using a filesOnTheWeb store on a
''' local server, and parses the XML it saved.
''' </summary>
Public Class Part006Tests
    <Fact>
    Public Sub UnsentSalesAndTheirLinesGoToTheCloudAndAreFlagged()
        Dim cuenta = NuevaCuenta()
        Dim cs = NuevaBase()
        ' The RFC is stored lowercased here, yet the cloud row is later expected to equal
        ' cuenta(0) as given.
        Inserta(cs, "cfd_datos", "usuarioAzure", cuenta(1), "passwordazure", cuenta(2), "rfcAzure", cuenta(0).ToLower(), "iddispositivo", "DISP-6",
                "areadenegocio", "A1", "latitud", "19.4", "longitud", "-99.1")
        Inserta(cs, "econfig", "sucursal", "CENTRO")
        Inserta(cs, "usuarios", "usuario", "SUP", "nombre", "Supervisor")
        Inserta(cs, "impuestos", "impuesto", "IVA", "descrip", "IVA 16")
        Inserta(cs, "prods", "articulo", "A1", "descrip", "Agua", "impuesto", "IVA", "costo", 20D, "costo_u", 22D, "unidad", "PZA")
        ' A sale and a return (sent with negative amounts), each with one line.
        Dim ventas As New Dictionary(Of String, String)
        For Each tipo In {"REM", "DEV"}
            ' Inserta answers the new sale's key, which is kept per document type so that its line
            ' can point to it.
            ventas(tipo) = Inserta(cs, "ventas", "tipo_doc", tipo, "estado", "CO", "f_emision", New Date(2017, 3, 1), "usuhora", "10:00:00",
                                   "importe", 100D, "impuesto", 16D, "tipo_cam", 1D, "pago1", 116D, "concepto1", "EFE", "usuario", "SUP", "moneda", "MN")
            Inserta(cs, "partvta", "venta", CInt(ventas(tipo)), "articulo", "A1", "precio", 50D, "cantidad", 2D, "descuento", 10D, "impuesto", 16D,
                    "observ", "Agua fria", "prcantidad", 1D, "usuhora", "10:00:00")
        Next

        ' Ejecuta answers the part's result text; "Ok." means the whole batch was sent.
        Assert.Equal("Ok.", Ejecuta("SALVAVENTASAZURE", cs))

        ' SALVAVENTASTABLE's answer is logged.
        Assert.Equal(1, Tabla(cs, "SELECT mensaje FROM mensajesError WHERE mensaje LIKE 'Enviando a Azure Table: %'").Rows.Count)
        Assert.Equal(2, Tabla(cs, "SELECT * FROM ventas WHERE statusazure = 'Ok.'").Rows.Count)
        Dim nube = Sesion(cuenta)
        ' ORDER BY tipo_doc DESC puts REM before DEV, so row 0 is the sale and row 1 is the
        ' return.
        Dim t = nube.SQLSelectAsDataTable("SELECT * FROM ventasacumuladas ORDER BY tipo_doc DESC")
        Assert.Equal(2, t.Rows.Count)
        ' The branch comes from econfig and the user name from usuarios.nombre. fechaEmision is
        ' written as yyyy-MM-dd text.
        Assert.Equal({cuenta(0), "DISP-6", "CENTRO", "A1", "Supervisor", "2017-03-01", "EFE"},
                     {t.Rows(0)("rfc"), t.Rows(0)("dispositivo"), t.Rows(0)("sucursal"), t.Rows(0)("areadenegocio"), t.Rows(0)("usuarionombre"),
                      t.Rows(0)("fechaEmision"), t.Rows(0)("formaPago1")})
        ' Each total is importe plus impuesto, 100 + 16 = 116, and the return's total is negated
        ' to −116.
        Assert.Equal({116D, -116D}, {CDec(t.Rows(0)("total")), CDec(t.Rows(1)("total"))})
        Dim p = nube.SQLSelectAsDataTable("SELECT * FROM partidasacumuladas WHERE guid = '" & t.Rows(0)("guid") & "'")
        Assert.Equal(1, p.Rows.Count)
        ' The description comes from the line's observ, the unit from prods, and the tax name from
        ' impuestos.descrip.
        Assert.Equal({"A1", "Agua fria", "PZA", "IVA 16"}, {p.Rows(0)("sku"), p.Rows(0)("descripcion"), p.Rows(0)("unidad"), p.Rows(0)("nombreImpuesto")})
        ' 100 less 10 % discount, 16 % tax.
        Assert.Equal(14.4D, CDec(p.Rows(0)("iva")))
    End Sub

    <Fact>
    Public Sub LinesWithoutObservationOrProductAreSentBeforeTheSaleIsFlagged()
        Dim cuenta = NuevaCuenta()
        Dim cs = NuevaBase()
        Inserta(cs, "cfd_datos", "usuarioAzure", cuenta(1), "passwordazure", cuenta(2), "rfcAzure", cuenta(0))
        Inserta(cs, "econfig", "sucursal", "CENTRO")
        Inserta(cs, "prods", "articulo", "A1", "descrip", "Agua")
        Dim venta = Inserta(cs, "ventas", "tipo_doc", "REM", "estado", "CO", "f_emision", Now, "importe", 100D, "impuesto", 16D, "tipo_cam", 1D)
        ' A line with no observation, and one whose article is no longer in prods.
        For Each linea In {({"A1", DBNull.Value}), ({"BORRADO", "Servicio"})}
            Inserta(cs, "partvta", "venta", CInt(venta), "articulo", linea(0), "observ", linea(1), "precio", 50D, "cantidad", 1D, "descuento", 0D,
                    "impuesto", 16D, "prcantidad", 1D)
        Next

        Assert.Equal("Ok.", Ejecuta("SALVAVENTASAZURE", cs))

        ' The one sale is flagged only after both of its lines were accepted.
        Assert.Equal("Ok.", Tabla(cs, "SELECT statusazure FROM ventas").Rows(0)(0))
        Dim p = Sesion(cuenta).SQLSelectAsDataTable("SELECT sku, descripcion FROM partidasacumuladas ORDER BY sku")
        Assert.Equal(2, p.Rows.Count)
        ' The line with no observ takes the product's descrip. The line whose article is gone
        ' keeps its observ as its description.
        Assert.Equal({"A1", "Agua", "BORRADO", "Servicio"}, {p.Rows(0)(0), p.Rows(0)(1), p.Rows(1)(0), p.Rows(1)(1)})
    End Sub

    <Fact>
    Public Sub TheXmlOfASaleOfAnyDayWithoutDueDateIsWellFormed()
        Dim cs = NuevaBase()
        ' The RFC and the client below contain & and ', so output that was not escaped would make
        ' XElement.Parse throw.
        Inserta(cs, "cfd_datos", "rfcAzure", "AB&C", "iddispositivo", "DISP-6")
        Inserta(cs, "prods", "articulo", "A1", "descrip", "Agua", "impuesto", "IVA")
        Dim venta = Inserta(cs, "ventas", "tipo_doc", "REM", "estado", "CO", "f_emision", Now, "cliente", "O'Brien & Hijos", "importe", 100D, "impuesto", 16D)
        Inserta(cs, "partvta", "venta", CInt(venta), "articulo", "A1", "precio", 100D, "cantidad", 1D, "descuento", 0D, "impuesto", 16D, "usufecha", Now)
        ' The store is pointed at the local test server, with the temp folder as its second
        ' argument.
        Dim pos As New filesOnTheWeb.filesOnTheWeb
        pos.setUrl("http://127.0.0.1:58000", IO.Path.GetTempPath())
        ' The process is created and its members are set late-bound, so this test bypasses
        ' Ejecuta.
        Dim proceso As Object = Activator.CreateInstance(Parte("006_part"))
        proceso.ConnectionString = cs
        proceso.pos = pos
        Salida(Sub() proceso.salvaVentaEnAzure())

        ' The saved file's name holds the guid in lowercase, and the container name holds the
        ' lowercased RFC.
        Dim guid = Tabla(cs, "SELECT guid FROM ventas").Rows(0)(0).ToString().ToLower()
        Dim documento = Xml.Linq.XElement.Parse(pos.obtienePOSString("ventas-ab&c", "ab0-0c-" & guid & ".xml"))
        ' The parsed attributes give back the original text, which shows the characters were
        ' escaped in the file.
        Assert.Equal({"AB&C", "O'Brien & Hijos"}, {documento.@RFC, documento.@cliente})
    End Sub
End Class
