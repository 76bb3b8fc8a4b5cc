''' <summary>MODIFICAPARTIDA (009): the sale-line editor that the touch terminal opens.</summary>
Public Class Part009Tests
    Inherits Ventanas
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own database and sale
    ''' line.
    ''' </summary>
    Private ReadOnly cs As String = NuevaBase()
    Private ReadOnly linea As String

    Public Sub New()
        ServidorWeb()
        ' The line has price 100, a 10 % discount, 16 % tax and quantity 1. linea keeps the line's
        ' id_salida.
        linea = Inserta(cs, "partvta", "venta", 1, "observ", "Cerveza", "precio", 100D, "descuento", 10D, "impuesto", 16D, "cantidad", 1D)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CierraTodo()
    End Sub

    <Fact>
    Public Sub ShowsThePriceWithTaxAndDiscountAndSavesItWithout()
        Dim proceso = Arranca("MODIFICAPARTIDA", cs, linea)
        Dim f = Ventana("009_My")
        ' The price shown includes both adjustments: 100 less 10 % is 90, and 90 plus 16 % is
        ' 104.40.
        Assert.Equal("104.40", Texto(f, "txtPrecio"))
        Pulsa(f, "buttonPlus")
        Pulsa(f, "buttonPlus")
        Pulsa(f, "buttonLess")
        ' The quantity goes 1 + 1 + 1 − 1 = 2.
        Assert.Equal("2.00", Texto(f, "txtCantidad"))
        Escribe(f, "txtPrecio", "1,044.00")
        Escribe(f, "txtDescripcion", "Cerveza clara")
        Pulsa(f, "buttonAceptar")
        Assert.Equal("ACCEPT", proceso.Result)
        Dim fila = Tabla(cs, "SELECT * FROM partvta WHERE id_salida = " & linea).Rows(0)
        ' The entered 1,044.00, thousands separator included, is stored without tax and discount:
        ' 1044 / 1.16 = 900, and 900 / 0.9 = 1000.
        Assert.Equal(1000D, Math.Round(CDec(fila("precio")), 2))
        Assert.Equal(2D, CDec(fila("cantidad")))
        Assert.Equal("Cerveza clara", fila("observ"))
    End Sub

    <Fact>
    Public Sub CancelAndDeleteAnswerWhatTheTerminalReads()
        Dim proceso = Arranca("MODIFICAPARTIDA", cs, linea)
        Pulsa(Ventana("009_My"), "buttonCancel")
        Assert.Equal("CANCEL", proceso.Result)
        proceso = Arranca("MODIFICAPARTIDA", cs, linea)
        Pulsa(Ventana("009_My"), "buttonDelete")
        ' Delete asks for confirmation in a message naming the line; answering Yes removes the
        ' row.
        Assert.Contains("Cerveza", Responde("Yes"))
        Assert.Equal("DELETE", proceso.Result)
        Assert.Equal(0, Tabla(cs, "SELECT * FROM partvta").Rows.Count)
    End Sub
End Class
