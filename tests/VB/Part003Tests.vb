''' <summary>A POS database with one sale of one line, ready for SALVAVENTASTABLE; the day is new to Azurite.</summary>
Module VentaDePrueba
    Function DiaNuevo() As Date
        Return New Date(2030, 1, 1).AddDays(New Random().Next(20000))
    End Function

    ''' <summary>Answers the sale's guid; its line, written as the touch terminal 019 writes it (no promotion columns), has puid "P-" &amp; guid and article P1.</summary>
    Function Venta(cs As String, dia As Date) As String
        Dim guid = System.Guid.NewGuid().ToString().ToUpper()
        Inserta(cs, "cfd_datos", "rfcAzure", "xaxx010101000", "iddispositivo", "D1", "areadenegocio", "A1", "latitud", "19.4", "longitud", "-99.1")
        Inserta(cs, "econfig", "sucursal", "CENTRO")
        Inserta(cs, "usuarios", "usuario", "SUP", "nombre", "Supervisor")
        Inserta(cs, "impuestos", "impuesto", "IVA", "valor", 16D, "descrip", "IVA 16%")
        Inserta(cs, "prods", "articulo", "P1", "descrip", "Pan", "impuesto", "IVA", "iepslitro", 0D, "costo", 5D, "costo_u", 6D, "unidad", "PZA")
        Dim v = Inserta(cs, "ventas", "guid", guid, "f_emision", dia, "f_movim", dia, "f_venc", dia, "estado", "CO", "usuhora", "10:30:00",
                        "cliente", "C1", "vend", "V1", "tipo_cam", 1D, "serieDocumento", "A", "no_referen", 7, "estacion", "E1", "usuario", "SUP",
                        "usufecha", dia, "importe", 100D, "impuesto", 16D, "pago1", 116D, "concepto1", "EFE", "tipo_doc", "REM", "corte", "1", "moneda", "MN")
        Inserta(cs, "partvta", "venta", CInt(v), "guid", guid, "puid", "P-" & guid, "articulo", "P1", "precio", 50D, "cantidad", 2D, "descuento", 0D,
                "impuesto", 16D, "observ", "Pan", "usuhora", "10:30:00", "prcantidad", 1D, "preciobase", 50D, "estado", "CO")
        Return guid
    End Function
End Module

Public Class Part003Tests
    Public Sub New()
        Ajustes.Lee()
    End Sub

    <Fact>
    Public Sub SaleLinesGoToSynoToAndAreFlaggedErrorsAreLogged()
        Dim cs = NuevaBase(), dia = DiaNuevo()
        Dim guid = Venta(cs, dia)
        Assert.Equal("", Ejecuta("SALVAVENTASTABLE", cs))
        Assert.Equal(1, CInt(Tabla(cs, "SELECT enazuretable FROM partvta").Rows(0)(0)))
        Dim linea As New synoTo(dia.ToString("yyyy-MM-dd"), "10:30:00", guid, "P-" & guid)
        linea.obtenerVentaGlobo()
        Assert.Equal("Ok.", linea.Mensaje)
        Assert.Equal(guid, linea.guid)
        Assert.Equal("P1", linea.sku)
        Assert.Equal("116.00", linea.total)
        Assert.Equal("CENTRO", linea.sucursal)
        Assert.Equal("Supervisor", linea.usuarionombre)
        Assert.Equal("IVA 16%", linea.nombreImpuesto)

        ' A line whose article is not in prods stops the run: the error lands in mensajesError.
        Inserta(cs, "partvta", "venta", 1, "articulo", "NOEXISTE", "precio", 1D, "cantidad", 1D, "descuento", 0D, "impuesto", 0D)
        Assert.Equal("", Ejecuta("SALVAVENTASTABLE", cs))
        Assert.Equal(1, Tabla(cs, "SELECT * FROM partvta WHERE enazuretable IS NULL").Rows.Count)
        Assert.Equal(1, Tabla(cs, "SELECT * FROM mensajesError").Rows.Count)
    End Sub
End Class
