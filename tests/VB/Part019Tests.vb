Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>The touch-screen sale terminal (019) run through RunFromDatabase, with 009, 030 and the stand-ins it calls.</summary>
Public Class Part019Tests
    Inherits Ventanas
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own database from
    ''' NuevaBase and its own temporary folder.
    ''' </summary>
    Private ReadOnly cs As String = NuevaBase()
    ''' <summary>
    ''' Creates touch&lt;guid&gt;\interface under the temp folder and keeps the parent path; Pagina
    ''' reads the terminal's pages from its interface subfolder.
    ''' </summary>
    Private ReadOnly app As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "touch" & Guid.NewGuid().ToString("N"), "interface")).Parent.FullName
    ''' <summary>
    ''' Task started by Arranca; the first test expects its Result to be "" once the terminal is
    ''' closed by typing salir.
    ''' </summary>
    Private proceso As Task(Of String)
    Private terminal As Form

    ''' <summary>
    ''' Every test starts with supervisor SUP, a 16% IVA tax and product A1 at 100, so one A1 line
    ''' costs 116 with tax and two cost 232.
    ''' </summary>
    Public Sub New()
        ServidorWeb()
        Inserta(cs, "usuarios", "usuario", "SUP", "supervisor", 1)
        Inserta(cs, "impuestos", "impuesto", "IVA", "valor", 16D)
        Producto("A1", "Cerveza clara", 100D)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CierraTodo()
    End Sub

    Private Sub Producto(articulo As String, descrip As String, precio As Decimal)
        ' Every product made here carries the IVA tax and is not a kit.
        Inserta(cs, "prods", "articulo", articulo, "descrip", descrip, "precio1", precio, "costo", 1D, "costo_u", 1D, "kit", 0, "impuesto", "IVA")
    End Sub

    Private Sub Boton(boton As String, lado As String, accion As String, Optional padre As String = "", Optional parametro As String = "")
        ' Every button belongs to business unit BAR with orden 1, and its description is its own
        ' code.
        Inserta(cs, "touchscreen", "unidaddenegocio", "BAR", "boton", boton, "izquierdaderecha", lado, "orden", 1, "descripcion", boton,
                "accion", accion, "imagen", "b.png", "botonpadre", padre, "parametro", parametro)
    End Sub

    ''' <summary>
    ''' Mono's engine-less WebBrowser switches every browser off when any one is disposed or finalized,
    ''' and a terminal whose browsers are off fails in Navigate: other tests' forms are finalized first.
    ''' </summary>
    Private Sub Abre()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        ' Part 019 is started with the test database and the app folder, and Ventana then gives
        ' its form.
        proceso = Arranca("019_touchScreen", cs, "", app)
        terminal = Ventana("019_touchScreen")
    End Sub

    Private Function Pagina(nombre As String) As String
        ' The do-nothing function makes a round trip through the terminal before the file is read,
        ' so the page reflects the events already dispatched.
        Consulta(terminal, Function() Nothing)
        Return IO.File.ReadAllText(IO.Path.Combine(app, "interface", nombre))
    End Function

    ''' <summary>Types into the code box and raises its KeyUp.</summary>
    Private Sub Teclea(texto As String, tecla As Keys)
        Escribe(terminal, "txtProducto", texto)
        Dispara(terminal, "txtProducto", "OnKeyUp", New KeyEventArgs(tecla))
    End Sub

    ''' <summary>A click on a menu page: Navigating of Web1/Web2 for the link that the page written by the terminal holds.</summary>
    Private Sub Toca(web As String, id As String)
        ' Web1 reads leftTouch.html and any other name reads rightTouch.html; the group holds the
        ' href of the link whose id matches, such as PROCEDIMIENTO_OPT_COBRAR for OPT_COBRAR, and
        ' it is "" when no link matches.
        Dim href = Regex.Match(Pagina(If(web = "Web1", "leftTouch.html", "rightTouch.html")), "id='" & id & "' href='([^']*)'").Groups(1).Value
        Assert.NotEqual("", href)
        ' The URI is built under app\interface, the folder the pages come from, and only the
        ' Navigating event is raised.
        Dispara(terminal, web, "OnNavigating", New WebBrowserNavigatingEventArgs(New Uri(app & "\interface\" & href, UriKind.RelativeOrAbsolute), ""))
    End Sub

    Private Sub ClicEnFila(fila As Integer)
        ' Only the wanted row is left selected before the click.
        Consulta(terminal, Function()
                          Dim dgv = CType(Busca(terminal, "dgv"), DataGridView)
                          dgv.ClearSelection()
                          dgv.Rows(fila).Selected = True
                          Return Nothing
                      End Function)
        ' A single left click at (5, 5); the row comes from the selection made just above.
        Dispara(terminal, "dgv", "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
    End Sub

    ''' <summary>The grid's rows as "sku x cantidad".</summary>
    Private Function Filas() As String()
        ' Cell 0 holds the article and cell 2 the quantity, shown without decimals, so one line of
        ' A1 reads "A1 x1".
        Return Consulta(terminal, Function() CType(Busca(terminal, "dgv"), DataGridView).Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value) & " x" & CDec(r.Cells(2).Value).ToString("0")).ToArray())
    End Function

    Private Function Total() As Decimal
        ' The terminal's total is read late-bound through CObj.
        Return Consulta(terminal, Function() CObj(terminal).total)
    End Function

    ''' <summary>A discount authorised through 030 by GER, who is added with the left button OPT_DESCUENTO.</summary>
    Private Sub Autoriza()
        Boton("OPT_DESCUENTO", "izquierda", "PROCEDIMIENTO")
        ' GER's clave is what Part030Tests.Cifra makes of "secreto", the password typed after the
        ' user name in Descuento.
        Inserta(cs, "usuarios", "usuario", "GER", "clave", Part030Tests.Cifra("secreto"))
    End Sub

    Private Sub Descuento(porcentaje As String)
        Toca("Web1", "OPT_DESCUENTO")
        Dim descuento = Ventana("030_part")
        ' User and password go in one box, separated by a space.
        Escribe(descuento, "txtName", "GER secreto")
        Escribe(descuento, "txtPorcentaje", porcentaje)
        Pulsa(descuento, "btnDefault")
    End Sub

    ''' <summary>The station's ticket printer and the branch.</summary>
    Private Sub Caja()
        Inserta(cs, "econfig", "sucursal", "S1", "empresa", "Mi empresa")
        Inserta(cs, "estaciones", "estacion", "ESTACION01", "pticket", "TICKETS")
    End Sub

    ''' <summary>Charges the sale through COBROTOUCH, paid with the total it proposes.</summary>
    Private Sub Cobra()
        Toca("Web1", "OPT_COBRAR")
        ' txtRecibido is left as proposed, so the sale is paid with exactly its total.
        Pulsa(Ventana("CobroTouch"), "btnCobrar")
    End Sub

    <Fact>
    Public Sub StartsOnTheLocalServerAsSupervisorAndCreatesTheLeftButtons()
        Abre()
        ' touchscreen starts empty for BAR, so these three left buttons, in orden, are the ones
        ' the terminal writes when it starts.
        Assert.Equal({"OPT_COBRAR", "OPT_CORTE", "OPT_FACTURAR"}, Tabla(cs, "SELECT boton FROM touchscreen WHERE unidaddenegocio = 'BAR' AND izquierdaderecha = 'izquierda' ORDER BY orden").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
        Assert.Contains("href='PROCEDIMIENTO_OPT_COBRAR'", Pagina("leftTouch.html"))
        ' The MODIFICAR_ link appears for the supervisor; the configtouch test shows it missing
        ' where the user is not a supervisor.
        Assert.Contains("href='MODIFICAR_OPT_CORTE'", Pagina("leftTouch.html"))
        ' Typing salir and Enter in the code box ends the terminal.
        Teclea("salir", Keys.Enter)
        Assert.Equal("", proceso.Result)
    End Sub

    <Fact>
    Public Sub ConfigtouchSendsTheSqlToTheDatabaseItNames()
        Dim otra = NuevaBase()
        ' A configtouch row for ip localhost names the other database as the one the terminal
        ' uses.
        Inserta(cs, "configtouch", "ip", "localhost", "connectionstring", otra)
        Abre()
        ' The three buttons created at start go to the named database only.
        Assert.Equal(3, Tabla(otra, "SELECT * FROM touchscreen").Rows.Count)
        Assert.Equal(0, Tabla(cs, "SELECT * FROM touchscreen").Rows.Count)
        ' The user is a supervisor in the local database only.
        Assert.DoesNotContain("MODIFICAR_", Pagina("leftTouch.html"))
    End Sub

    <Fact>
    Public Sub AddsAProductByCodeOrKeyAndNothingForAnUnknownCode()
        ' Key 750100 stands for one A1.
        Inserta(cs, "clavesadd", "clave", "750100", "articulo", "A1", "cantidad", 1D, "prcantidad", 0D)
        Abre()
        Teclea("A1", Keys.Enter)
        Teclea("NOEXISTE", Keys.Enter)
        Teclea("750100", Keys.Enter)
        ' The unknown code adds no line; the other two add one A1 each, 2 x 116 = 232.
        Assert.Equal({"A1 x1", "A1 x1"}, Filas())
        Assert.Equal(232D, Total())
        ' The code box is emptied after each entry.
        Assert.Equal("", Texto(terminal, "txtProducto"))
        Dim venta = Tabla(cs, "SELECT * FROM ventas").Rows.Cast(Of DataRow)().Single()
        ' An uncharged sale is pending (PE) under a temporary series until it is charged.
        Assert.Equal("PE", venta("estado"))
        Assert.Equal("TEMPSERIE", venta("serieDocumento"))
        Dim lineas = Tabla(cs, "SELECT * FROM partvta WHERE venta = " & venta("venta") & " ORDER BY id_salida").Rows
        Assert.Equal(2, lineas.Count)
        Assert.Equal(100D, CDec(lineas(0)("precio")))
        ' Each line stores the catalog price and the tax percentage.
        Assert.Equal(16D, CDec(lineas(0)("impuesto")))
        ' A line added by key keeps the key it was added with.
        Assert.Equal("750100", lineas(1)("clave"))
    End Sub

    <Fact>
    Public Sub DownArrowSearchesAndPutsTheChosenArticleInTheCodeBox()
        Producto("A2", "Cerveza oscura", 110D)
        Producto("B1", "Agua", 10D)
        Abre()
        ' Down with "cerv cla" opens the search; only "Cerveza clara" holds both words, so A2 and
        ' B1 are left out.
        Teclea("cerv cla", Keys.Down)
        Dim busqueda = Ventana("BuscaProductosTouch")
        Assert.Equal(1, Consulta(busqueda, Function() CType(Busca(busqueda, "lstProductos"), ListBox).Items.Count))
        Pulsa(busqueda, "btnElegir")
        Assert.Equal("A1", Texto(terminal, "txtProducto"))
    End Sub

    <Fact>
    Public Sub ALineIsEditedThrough009AndADeletedLineLeavesTheGrid()
        Abre()
        Teclea("A1", Keys.Enter)
        Teclea("A1", Keys.Enter)
        ClicEnFila(0)
        Dim edicion = Ventana("009_My")
        ' Plus raises the first line to 2, giving 3 x 116 = 348.
        Pulsa(edicion, "buttonPlus")
        Pulsa(edicion, "buttonAceptar")
        Assert.Equal({"A1 x2", "A1 x1"}, Filas())
        Assert.Equal(348D, Total())
        ClicEnFila(1)
        ' Deleting the second line after the Yes leaves 2 x 116 = 232 and a single partvta row.
        Pulsa(Ventana("009_My"), "buttonDelete")
        Responde("Yes")
        Assert.Equal({"A1 x2"}, Filas())
        Assert.Equal(232D, Total())
        Assert.Equal(1, Tabla(cs, "SELECT * FROM partvta").Rows.Count)
    End Sub

    <Fact>
    Public Sub DiscountAuthorisedThrough030GoesToEveryLine()
        Autoriza()
        Abre()
        Teclea("A1", Keys.Enter)
        Toca("Web1", "OPT_DESCUENTO")
        ' Cancelling the authorisation leaves the 116 unchanged.
        Pulsa(Ventana("030_part"), "btnCancelar")
        Assert.Equal(116D, Total())
        ' 10% off 116 takes 11.60, leaving 104.40, and each line stores descuento 10.
        Descuento("10")
        Assert.Equal(104.4D, Total())
        Assert.Equal(10D, CDec(Tabla(cs, "SELECT descuento FROM partvta").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub ALineAddedAndEditedUnderADiscountIsDiscountedOnce()
        Autoriza()
        Abre()
        ' The discount is set before any line exists and must still apply to the line added
        ' afterwards.
        Descuento("10")
        Teclea("A1", Keys.Enter)
        ClicEnFila(0)
        Pulsa(Ventana("009_My"), "buttonAceptar")
        ' 100 plus 16% tax is 116; less 10% is 104.40 (not 93.96, the discount taken twice).
        Assert.Equal(104.4D, Total())
    End Sub

    <Fact>
    Public Sub ADiscountedSaleStoresTheTaxItHoldsAndTheNextSaleHasNoDiscount()
        Caja()
        Autoriza()
        Boton("OPT_COBRAR", "izquierda", "PROCEDIMIENTO")
        Abre()
        Teclea("A1", Keys.Enter)
        Descuento("10")
        ' After the charge the next A1 costs the full 116, so the discount does not carry into the
        ' new sale.
        Cobra()
        Teclea("A1", Keys.Enter)
        Assert.Equal(116D, Total())
        ' 104.40 charged holds 104.40 * 16 / 116 = 14.40 of tax on 90 net (not 18.56 on 85.84).
        Dim venta = Tabla(cs, "SELECT importe, impuesto FROM ventas WHERE estado = 'CO'").Rows(0)
        Assert.Equal({90D, 14.4D}, {CDec(venta("importe")), CDec(venta("impuesto"))})
    End Sub

    <Fact>
    Public Sub MenuButtonShowsItsRightButtonsAndAProductButtonAddsItsProduct()
        Boton("BEBIDAS", "izquierda", "BOTONES")
        ' CERVEZA is a right button under BEBIDAS whose parameter is the product it adds.
        Boton("CERVEZA", "derecha", "PRODUCTO", "BEBIDAS", "A1")
        Abre()
        Toca("Web1", "BEBIDAS")
        Toca("Web2", "CERVEZA")
        Assert.Equal({"A1 x1"}, Filas())
        Assert.Equal("Ok.", Texto(terminal, "lblMensajes"))
    End Sub

    <Fact>
    Public Sub OptionSetWithQuantitiesAddsTheBaseProductAndItsOptions()
        Producto("H1", "Hamburguesa", 80D)
        Producto("Q1", "Queso", 10D)
        Boton("COMIDA", "izquierda", "BOTONES")
        Boton("HAMBURGUESA", "derecha", "OPCIONES", "COMIDA", "H1")
        ' The group allows at most 2 of each option, as the "permitida: 2" message below shows;
        ' Inserta answers the new row's id.
        Dim grupo = CInt(Inserta(cs, "touchopciones", "unidaddenegocio", "BAR", "boton", "HAMBURGUESA", "nombreGrupo", "Extras", "cantidad", 2))
        ' The option's id is the link id that Toca taps on the right page.
        Dim queso = Inserta(cs, "touchopcionesdetalle", "id_opcion", grupo, "boton", "HAMBURGUESA", "articulo", "Q1", "cantidad", 0D, "precio", 5D, "observaciones", "Queso", "forzoso", False)
        Producto("T1", "Tocino", 12D)
        Inserta(cs, "touchopcionesdetalle", "id_opcion", grupo, "boton", "HAMBURGUESA", "articulo", "T1", "cantidad", 0D, "precio", 6D, "observaciones", "Tocino", "forzoso", False)
        Abre()
        Toca("Web1", "COMIDA")
        Toca("Web2", "HAMBURGUESA")
        Toca("Web2", queso)
        Dim cantidad = Ventana("frmDetalleOpciones")
        ' 3 is over the group's 2 and is refused with a message; 2 is accepted.
        Escribe(cantidad, "txtCantidad", "3")
        Pulsa(cantidad, "buttonAceptar")
        Assert.Contains("permitida: 2", Responde("OK"))
        Escribe(cantidad, "txtCantidad", "2")
        Pulsa(cantidad, "buttonAceptar")
        Assert.Contains("Cantidad 2", Pagina("rightTouch.html"))
        ' Sells the base product together with the chosen options.
        Toca("Web2", "DISPARAROPCIONES_HAMBURGUESA")
        ' The options go in the quantities chosen; the bacon left at 0 is not sold.
        Assert.Equal({"H1 x1", "Q1 x2"}, Filas())
        ' The option's line is charged at its own price (the catalog has 10), also in importe.
        Dim opcion = Tabla(cs, "SELECT precio, importe FROM partvta WHERE articulo = 'Q1'").Rows(0)
        ' Importe is the option price times quantity, 5 x 2 = 10.
        Assert.Equal({5D, 10D}, {CDec(opcion("precio")), CDec(opcion("importe"))})
        Assert.Contains("href='OPCIONES_HAMBURGUESA'", Pagina("rightTouch.html"))
    End Sub

    <Fact>
    Public Sub CheckoutChargesThroughCobrotouchClosesTheSaleAndClearsTheGrid()
        Caja()
        ' Series S1 is at 41, so the charged sale takes number 42.
        Inserta(cs, "consec", "dato", "S1", "consec", 41)
        Abre()
        Toca("Web1", "OPT_COBRAR")
        ' Charging with no lines shows a message.
        Assert.Contains("No se han capturado productos", Responde("OK"))
        Teclea("A1", Keys.Enter)
        ' Pos.Salida returns the output produced while the charge runs.
        Dim salida = Pos.Salida(Sub()
                                    Toca("Web1", "OPT_COBRAR")
                                    Dim cobro = Ventana("CobroTouch")
                                    Assert.Equal("116.00", Texto(cobro, "txtRecibido"))
                                    Escribe(cobro, "txtRecibido", "200")
                                    Pulsa(cobro, "btnCobrar")
                                    ' Round trip so the terminal has finished the charge before
                                    ' the checks.
                                    Consulta(terminal, Function() Nothing)
                                End Sub)
        Assert.Empty(Filas())
        Assert.Equal(0D, Total())
        Dim venta = Tabla(cs, "SELECT * FROM ventas").Rows(0)
        Assert.Equal("CO", venta("estado"))
        Assert.Equal("S1", venta("serieDocumento"))
        Assert.Equal(42, CInt(venta("no_referen")))
        ' 200 paid in cash (EFE) and 84 change (CAM), that is 200 - 116.
        Assert.Equal({"EFE", "CAM"}, {CStr(venta("concepto1")), CStr(venta("concepto2"))})
        Assert.Equal({200D, 84D}, {CDec(venta("pago1")), CDec(venta("pago2"))})
        Dim flujo = Tabla(cs, "SELECT concepto, ing_eg, importe FROM flujo WHERE venta = " & venta("venta") & " ORDER BY flujo").Rows
        ' Cash flow records the 200 as income from the customer and the 84 change as an outflow.
        Assert.Equal({"CLIEN I 200", "CAM E 84"}, flujo.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1) & " " & CDec(r(2)).ToString("0")))
        ' The output shows a ticket print reporting Error and the sale still being sent.
        Assert.Contains("Printing Ticket... Error", salida)
        Assert.Contains("Enviado venta:", salida)
    End Sub

    <Fact>
    Public Sub ASaleChargedWithoutTicketDataIsClosedAndACheckoutErrorIsShownToTheCashier()
        Abre()
        Teclea("A1", Keys.Enter)
        Cobra()
        ' With no station row no ticket is printed, but the sale is closed: the next line opens a new one.
        Assert.Empty(Filas())
        Teclea("A1", Keys.Enter)
        ' Nor with the station but no econfig row, where there is no company for the ticket.
        Inserta(cs, "estaciones", "estacion", "ESTACION01", "pticket", "TICKETS")
        Cobra()
        Assert.Empty(Filas())
        Teclea("A1", Keys.Enter)
        ' Two charged sales and the new pending one.
        Assert.Equal({"CO", "CO", "PE"}, Tabla(cs, "SELECT estado FROM ventas ORDER BY venta").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
        ' A payment screen that answers no payments leaves the sale open and tells the cashier.
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        ' With the COBROTOUCH format removed, the payment screen answers no payments.
        Assert.Equal("Ok.", sql.SQLExec("DELETE FROM formatosdelta WHERE formato = 'COBROTOUCH'"))
        Toca("Web1", "OPT_COBRAR")
        Assert.StartsWith("Error al cobrar la venta", Responde("OK"))
        ' The line stays, so the sale was not closed.
        Assert.Equal({"A1 x1"}, Filas())
    End Sub
End Class
