''' <summary>
''' Checks that SUBEPRODUCTOS sends a product notice queued in mensajesparalanube into the account's
''' cloud skus table. The POS database holds the account in cfd_datos and a kit K1 with an extra
''' code, a component and an optional replacement. Each pass of the loop changes the price, queues a
''' notice, runs the upload and reads the single cloud row back.
''' </summary>
Public Class Part026Tests
    <Fact>
    Public Sub ProductNoticesUpsertTheProductWithItsXmlAndAreDeleted()
        Dim cuenta = NuevaCuenta()
        Dim cs = NuevaBase()
        ' rfcAzure is stored lower-cased, yet the cloud row is expected to carry the account's RFC
        ' as issued.
        Inserta(cs, "cfd_datos", "usuarioAzure", cuenta(1), "passwordazure", cuenta(2), "rfcAzure", cuenta(0).ToLower(), "iddispositivo", "DISP-26")
        Inserta(cs, "econfig", "sucursal", "CENTRO")
        Inserta(cs, "prods", "articulo", "K1", "guid", "G-K1", "descrip", "Paquete", "precio1", 30D, "unidad", "PZA", "costo", 12D, "linea", "BEB", "kit", 1)
        Inserta(cs, "clavesadd", "clave", "750100", "articulo", "K1", "cantidad", 1D)
        ' The kit: 2 of B1, which may be replaced by C1.
        Inserta(cs, "componen", "articulo", "K1", "minimo", 1D)
        Inserta(cs, "comppart", "articulo", "K1", "componente", "B1", "cantidad", 2D, "idpartida", 7)
        ' Option id 7 matches the component row's idpartida, which ties C1 to B1.
        Inserta(cs, "compopt", "id", 7, "idOpcion", 1, "articulo", "C1")
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        ' The second notice of the same product (a new price) updates its row and its version.
        Dim version = 0
        For Each precio In {30D, 35D}
            Assert.Equal("Ok.", sql.SQLExec("UPDATE prods SET precio1 = " & precio & "; INSERT INTO mensajesparalanube (tipo, guid) VALUES ('sku', 'K1')"))
            Assert.Equal("Ok.", Ejecuta("SUBEPRODUCTOS", cs))
            ' Each run must empty the queue, so the second pass starts with only its own notice.
            Assert.Equal(0, Tabla(cs, "SELECT * FROM mensajesparalanube").Rows.Count)
            Dim t = Sesion(cuenta).SQLSelectAsDataTable("SELECT * FROM skus")
            Assert.Equal(1, t.Rows.Count)
            Assert.Equal({cuenta(0), "G-K1", "K1", "Paquete", "PZA", "BEB"}, {t.Rows(0)("rfc"), t.Rows(0)("guid"), t.Rows(0)("sku"), t.Rows(0)("descripcion"), t.Rows(0)("unidad"), t.Rows(0)("linea")})
            Assert.Equal({precio, 12D}, {CDec(t.Rows(0)("precio1")), CDec(t.Rows(0)("costopromedio"))})
            version += 1
            ' The version goes 1 then 2, because the second notice updates the same row instead of
            ' adding one.
            Assert.Equal(version, CInt(t.Rows(0)("version")))
            Assert.Contains("<articulo>K1</articulo>", t.Rows(0)("prods"))
            Assert.Contains("<clave>750100</clave>", t.Rows(0)("clavesadd"))
            Assert.Contains("<componente>B1</componente>", t.Rows(0)("componen"), StringComparison.OrdinalIgnoreCase)
            Assert.Contains("<opcion>C1</opcion>", t.Rows(0)("componen"))
        Next
    End Sub
End Class
