''' <summary>
''' These tests run a compiled part end to end and check what it prints and what it writes back. The
''' 011 tests seed sales and their lines into a new database with Inserta, run the part by name with
''' Ejecuta, and read the tables back with Tabla. The 013 test compares the part's printed output
''' with its own Encrypt method, called by reflection. The 010 test reads a transfer-order XML
''' example into START and writes it back through XmlSerializer.
''' </summary>
Public Class Part011Tests
    <Fact>
    Public Sub SalesMatchingTheirLinesAreExportedOthersLogged()
        Dim cs = NuevaBase()
        ' Lines: precio 10, cantidad 3, a01 1, descuento 10 % -> importe 18.
        Dim buena = Inserta(cs, "ventas", "f_emision", Now, "exportado", 0, "importe", 18D, "impuesto", 0D, "guid", "G-BUENA", "areadenegocio", "A1", "tipo_doc", "REM", "tipo_cam", 1D)
        ' The bad sale claims 50 while its lines add up to 18, so the part should refuse to export
        ' it and log the mismatch.
        Dim mala = Inserta(cs, "ventas", "f_emision", Now, "exportado", 0, "importe", 50D, "impuesto", 0D, "guid", "G-MALA", "areadenegocio", "A1", "tipo_doc", "REM", "tipo_cam", 1D)
        ' Both sales get identical lines, so the header total is the only difference between them.
        For Each v In {buena, mala}
            Inserta(cs, "partvta", "venta", CInt(v), "cantidad", 3D, "a01", 1D, "precio", 10D, "descuento", 10D, "impuesto", 0D, "invent", 1)
        Next
        ' Ejecuta must answer an empty string even though one sale fails, and the "Venta Ok." text
        ' is read from the captured console output.
        Dim salida = Pos.Salida(Sub() Assert.Equal("", Ejecuta("011_part", cs)))
        Assert.Contains("Venta Ok.: G-BUENA", salida)
        Assert.Equal(1, CInt(Tabla(cs, "SELECT exportado FROM ventas WHERE venta = " & buena).Rows(0)(0)))
        Assert.Equal(0, CInt(Tabla(cs, "SELECT exportado FROM ventas WHERE venta = " & mala).Rows(0)(0)))
        ' Only the mismatched sale may leave a row here.
        Dim errores = Tabla(cs, "SELECT * FROM erroresPartidas")
        Assert.Equal(1, errores.Rows.Count)
        Assert.Equal("G-MALA", errores.Rows(0)("guid"))
        ' The error row keeps both sides of the mismatch: 18 from the lines and 50 from the sale
        ' header.
        Assert.Equal(18D, CDec(errores.Rows(0)("partidastotal")))
        Assert.Equal(50D, CDec(errores.Rows(0)("ventatotal")))
    End Sub

    <Fact>
    Public Sub ASaleWithoutLinesIsCheckedAndTheOthersAfterIt()
        Dim cs = NuevaBase()
        ' This sale has no partvta rows at all, and it is dated later than the good sale.
        Inserta(cs, "ventas", "f_emision", Now, "exportado", 0, "importe", 10D, "impuesto", 0D, "guid", "G-VACIA", "tipo_doc", "REM", "tipo_cam", 1D)
        Dim buena = Inserta(cs, "ventas", "f_emision", Now.AddDays(-1), "exportado", 0, "importe", 18D, "impuesto", 0D, "guid", "G-BUENA", "tipo_doc", "REM", "tipo_cam", 1D)
        Inserta(cs, "partvta", "venta", CInt(buena), "cantidad", 3D, "a01", 1D, "precio", 10D, "descuento", 10D, "impuesto", 0D, "invent", 1)
        ' Neither the printed output nor the answer is checked here; only the tables are.
        Salida(Sub() Ejecuta("011_part", cs))
        Assert.Equal(1, CInt(Tabla(cs, "SELECT exportado FROM ventas WHERE venta = " & buena).Rows(0)(0)))
        Dim errores = Tabla(cs, "SELECT * FROM erroresPartidas")
        Assert.Equal("G-VACIA", errores.Rows(0)("guid"))
        ' With no lines, the lines total is 0, yet the good sale is still exported.
        Assert.Equal(0D, CDec(errores.Rows(0)("partidastotal")))
    End Sub
End Class

Public Class Part013Tests
    <Fact>
    Public Sub PrintsTheCipherOfItsText()
        ' Trim drops the line end that the part prints after the text.
        Dim impreso = Pos.Salida(Sub() Ejecuta("013_My", NuevaBase())).Trim()
        Dim encrypt = Parte("013_My").GetMethod("Encrypt")
        ' Encrypt is Shared, since it is invoked with Nothing as its target.
        Assert.Equal(encrypt.Invoke(Nothing, {"Jordan"}), impreso)
        ' The printed text must be Base64 that decodes to exactly 16 bytes.
        Assert.Equal(16, Convert.FromBase64String(impreso).Length)
        ' A different input must give a different output, so the part cannot just print a
        ' constant.
        Assert.NotEqual(impreso, encrypt.Invoke(Nothing, {"Jordan2"}))
    End Sub
End Class

Public Class Part010Tests
    <Fact>
    Public Sub TransferOrderFileReadsAndWritesBack()
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(START))
        Dim orden As START
        ' The example file sits under 010_part, one folder above the test binaries.
        Using r As New IO.StreamReader(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "010_part", "example", "traspaso.xml"))
            orden = CType(serializer.Deserialize(r), START)
        End Using
        ' STORENUMBERORGINATED is a Short, so the expected value is cast to match.
        Assert.Equal(CShort(3), orden.SYSTEMHEADER.STORENUMBERORGINATED)
        Assert.Equal("100245", orden.FILEHEADER.TRANSFERORDER_ORDER_NUM)
        Assert.Equal(2, orden.FILEDETAILS.Length)
        ' The order is serialized to a string and read back, so the test proves the types write
        ' what they read.
        Dim texto As New IO.StringWriter()
        serializer.Serialize(texto, orden)
        Dim otra = CType(serializer.Deserialize(New IO.StringReader(texto.ToString())), START)
        ' QUANTITY is an SByte, so it only holds values from -128 to 127.
        Assert.Equal(CSByte(24), otra.FILEDETAILS(0).QUANTITY)
        Assert.Equal("Agua 1 l", otra.FILEDETAILS(1).DESCRIPTION)
    End Sub
End Class
