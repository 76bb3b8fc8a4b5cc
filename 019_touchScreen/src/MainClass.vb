' Runs a full-screen touch point-of-sale window. A left browser pane shows the general menu, a
' right pane shows submenus, product buttons and option pickers, and a grid lists the lines of the
' open sale. Clicks in the panes arrive as navigations, which the Navigating handlers cancel and
' turn into actions by URL prefix; typed codes arrive through the product box. productoNuevo opens
' a ventas header on the first line, writes each partvta line and adds a grid row, and
' calculaImporte rebuilds total and impuesto from the grid. cobraVenta charges those totals,
' closes the header, writes flujo rows, prints and resets the sale state. Main must run first: it
' picks the data endpoint, reads the user's supervisor flag and branch, and builds the layout,
' menu and grid columns before showing the window.
Imports System.Drawing
Imports MyBusinessPOS
Imports SQLCloud.mainFunctions

Public Class MainClass

    ''' <summary>
    ''' Root folder of the interface. Image paths and the prefix stripped from navigation URLs are
    ''' built from it, e.g. AppPath &amp; "\interface\imagenes\logo.jpg".
    ''' </summary>
    Public AppPath As String = ""

    ''' <summary>
    ''' Passed with every query and stored-procedure call. Main also uses it to read configtouch
    ''' through the local helper.
    ''' </summary>
    Public ConnectionString As String = ""

    ''' <summary>
    ''' Breadcrumb of opened submenus passed to the right pane. The left pane resets it to one level
    ''' and the right pane appends to it, e.g. "&gt;A" and then "&gt;A&gt;B".
    ''' </summary>
    Public navigation As String = ""

    ''' <summary>
    ''' Checked against usuarios.supervisor in Main and stamped as usuario on ventas, partvta and
    ''' flujo rows.
    ''' </summary>
    Public Uid As String = ""

    ''' <summary>
    ''' Becomes ESTACION01 when blank. It selects the estaciones row whose pticket column names the
    ''' ticket printer, and it is written as caja and estacion on new rows.
    ''' </summary>
    Public Estacion As String

    ''' <summary>
    ''' Last submenu opened in either pane. It is redrawn after button edits and option
    ''' confirmation, and it becomes the parent of new right buttons.
    ''' </summary>
    Public lastBotton As String = ""

    ''' <summary>
    ''' Id of the open ventas header, where 0 means no sale has started yet. productoNuevo sets it
    ''' from the insert id and cobraVenta sets it back to 0.
    ''' </summary>
    Public Venta As Integer = 0

    ''' <summary>
    ''' Set in Main and handed to every interfaceWeb built here.
    ''' </summary>
    Public esSupervisor As Boolean

    ''' <summary>
    ''' Assigned only in Main, and every later query goes through it, so no other method here may
    ''' run before Main.
    ''' </summary>
    Public sql As SQLCloud.SQLWebTools

    Public tools As New SQLCloud.SQLCloudTools

    ''' <summary>
    ''' Filters the touchscreen and touchopciones rows and is written on the seeded buttons.
    ''' </summary>
    Public unidadDeNegocio As String = "BAR"

    ''' <summary>
    ''' Used only in Main, to read configtouch before the web helper exists.
    ''' </summary>
    Public sqlLocal As New SQLCloud.SQLServerTools

    ''' <summary>
    ''' Sale total with tax and discount applied, rebuilt by calculaImporte. cobraVenta charges this
    ''' value.
    ''' </summary>
    Public total As Decimal = 0

    ''' <summary>
    ''' Tax contained in total, also rebuilt by calculaImporte.
    ''' </summary>
    Public impuesto As Decimal = 0

    Public gf As New SQLCloud.GlobalFunctions

    ''' <summary>
    ''' Read from econfig in Main. New headers get it as sucursal, and cobraVenta uses it as the
    ''' closing series and as the consecutive key.
    ''' </summary>
    Public Sucursal As String = ""

    ''' <summary>
    ''' Created in Main. cobraVenta and the option handlers use it to show errors to the user.
    ''' </summary>
    Public messages As mensajes

    ''' <summary>
    ''' Lays out the window in code. A bottom strip holds the message label, the total and the
    ''' product box. Above it, two nested split containers place the menu browser, the submenu
    ''' browser and the sale grid side by side. This must run after Main has set the helpers and
    ''' before creaInterfasIzquierda and formateaGrid fill Web1 and dgv.
    ''' </summary>
    Public Sub iniciaComponentes()
        Me.Panel1.Controls.Add(lblMensajes)
        Me.Panel1.Controls.Add(txtTotal)
        Me.Panel1.Controls.Add(Label1)
        Me.Panel1.Controls.Add(txtProducto)

        Me.Panel1.Dock = DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 560)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1127, 106)
        Me.Panel1.TabIndex = 0
        Me.Panel1.BackColor = Color.DarkSeaGreen

        ' 
        ' SplitContainer
        ' 
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"

        Me.Controls.Add(Me.SplitContainer1)

        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"

        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Web1)

        Me.SplitContainer2.Panel1.Controls.Add(Me.Web2)
        Me.SplitContainer2.Panel2.Controls.Add(Me.dgv)


        ' With the containers' default side-by-side split, these distances are the pixel widths of
        ' the menu pane (65) and the submenu pane (115); the grid takes the remaining width.
        Me.SplitContainer1.SplitterDistance = 65
        Me.SplitContainer2.SplitterDistance = 115
        '
        'Web1
        '
        Me.Web1.Dock = DockStyle.Fill
        Me.Web1.Location = New System.Drawing.Point(0, 0)
        Me.Web1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.Web1.Name = "Web1"
        Me.Web1.Size = New System.Drawing.Size(424, 714)
        Me.Web1.TabIndex = 0
        '
        'Web2
        '
        Me.Web2.Dock = DockStyle.Fill
        Me.Web2.Location = New System.Drawing.Point(0, 0)
        Me.Web2.MinimumSize = New System.Drawing.Size(20, 20)
        Me.Web2.Name = "Web2"
        Me.Web2.Size = New System.Drawing.Size(424, 714)
        Me.Web2.TabIndex = 1
        '
        'txtProducto
        '
        Me.txtProducto.BackColor = Color.Black
        Me.txtProducto.Dock = DockStyle.Bottom
        Me.txtProducto.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProducto.ForeColor = Color.Lime

        Me.txtProducto.Location = New System.Drawing.Point(0, 76)
        Me.txtProducto.Name = "txtProducto"
        Me.txtProducto.Size = New System.Drawing.Size(1127, 30)
        Me.txtProducto.TabIndex = 0

        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial Black", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(566, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(225, 48)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "T O T A L $"
        '
        'txtTotal
        '
        Me.txtTotal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTotal.BackColor = Color.Black
        Me.txtTotal.Font = New System.Drawing.Font("Arial Black", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTotal.ForeColor = Color.Lime
        Me.txtTotal.Location = New System.Drawing.Point(814, 10)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.Size = New System.Drawing.Size(301, 54)
        Me.txtTotal.TabIndex = 2
        Me.txtTotal.Text = "0.00"
        Me.txtTotal.TabStop = False
        ' Read-only and out of the tab order; only calculaImporte and cobraVenta write this box.
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.TextAlign = HorizontalAlignment.Right
        '
        'lblMensajes
        '
        Me.lblMensajes.AutoSize = True
        Me.lblMensajes.BackColor = Color.White
        Me.lblMensajes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensajes.Location = New System.Drawing.Point(12, 13)
        Me.lblMensajes.Name = "lblMensajes"
        Me.lblMensajes.Size = New System.Drawing.Size(30, 25)
        Me.lblMensajes.TabIndex = 3
        Me.lblMensajes.Text = "..."
        '
        'dgv
        '
        Me.dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Dock = DockStyle.Fill
        Me.dgv.Location = New System.Drawing.Point(0, 0)
        Me.dgv.Name = "dgv"
        Me.dgv.RowTemplate.Height = 72
        Me.dgv.Size = New System.Drawing.Size(415, 560)
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        ' Users cannot edit cells directly. Quantities, prices and discounts change only where
        ' code rewrites the cells (dgv_MouseClick and ejecutaProcedimiento), and those paths then
        ' recompute the totals.
        Me.dgv.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgv.TabIndex = 0
        '
        'MainClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 22.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.BackColor = Color.White
        Me.BackgroundImageLayout = ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(1273, 714)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial Narrow", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "Form1"
        Me.StartPosition = FormStartPosition.CenterParent
        ' Main later removes the border and sizes the form to the whole primary monitor.
        Me.WindowState = FormWindowState.Maximized
        Me.Text = "Touch Screen"

    End Sub

    ''' <summary>
    ''' Opens the session and shows the window modally, so this returns only when the window closes.
    ''' Any exception during setup is written to the console and the window is not shown.
    ''' </summary>
    Public Sub Main()
        Try
            sqlLocal.SetConnection(ConnectionString)
            Dim t As Object = sqlLocal.SQLTable("SELECT * FROM configtouch", ConnectionString)

            ' With no configtouch row, the web helper points at a service on this machine and uses
            ' ConnectionString. Otherwise the host and connection string come from that row's ip
            ' and connectionstring columns.
            If t.Rows.Count = 0 Then
                sql = New SQLCloud.SQLWebTools("http://localhost:54000/SQLConnection.asmx", ConnectionString)
            Else
                sql = New SQLCloud.SQLWebTools("http://" & t.Rows(0)("ip").ToString.Trim & ":54000/SQLConnection.asmx", t.Rows(0)("connectionstring"))
            End If

            ' A blank station name becomes ESTACION01, which then selects the estaciones row used
            ' for ticket printing.
            If Estacion.Trim = "" Then
                Estacion = "ESTACION01"
            End If

            esSupervisor = False
            Console.WriteLine(sql.getUrl)
            ' Supervisor rights hold only when the user's row exists and its supervisor column
            ' equals 1. A missing user leaves esSupervisor False.
            Dim d As Object = sql.SQLTable("SELECT supervisor FROM usuarios WHERE usuario = '" & Uid.Replace("'", "''") & "'", ConnectionString)

            If d.Rows.Count > 0 Then
                If d.Rows(0)("supervisor") = 1 Then
                    esSupervisor = True
                End If
            End If

            Dim s As DataTable = sql.SQLTable("SELECT * FROM econfig", ConnectionString)

            ' With no econfig row, Sucursal stays empty and cobraVenta then uses the empty string
            ' as both the serie and the consecutive key.
            If s.Rows.Count > 0 Then
                Sucursal = s.Rows(0)("sucursal")
            End If

            messages = New mensajes()

            ' Seeding runs before the menu is drawn, so the default buttons already appear on
            ' first start.
            botonesIniciales()

            ' The layout must exist before the panes are filled. formateaGrid must also run before
            ' any productoNuevo call, because AddRow fills cells by position.
            iniciaComponentes()
            creaInterfasIzquierda()
            formateaGrid()

            Me.FormBorderStyle = FormBorderStyle.None
            Me.Location = New System.Drawing.Point(0, 0)
            ' The window covers the whole primary monitor without a border.
            Me.Size = SystemInformation.PrimaryMonitorSize

            Me.ShowDialog()


        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Seeds three left-menu buttons (charge account, partial cut, invoice), but only when the
    ''' touchscreen table has no rows at all, for any unit; once any row exists nothing is inserted.
    ''' Their boton codes are the ones ejecutaProcedimiento dispatches on, and orden 21 to 23 sets
    ''' their place in the left menu, which is sorted by orden.
    ''' </summary>
    Public Sub botonesIniciales()
        Dim iniciales As Object = sql.SQLTable("SELECT * FROM touchscreen", ConnectionString)
        If iniciales.Rows.Count = 0 Then

            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_COBRAR")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 21)
            sql.AddField("descripcion", "COBRAR CUENTA")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "pagar.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_COBRA")
            sql.AddField("opciones", "")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_CORTE")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 22)
            sql.AddField("descripcion", "CORTE PARCIAL")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "corte.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_COBRA")
            sql.AddField("opciones", "")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("touchscreen")
            sql.AddField("unidaddenegocio", unidadDeNegocio)
            sql.AddField("boton", "OPT_FACTURAR")
            sql.AddField("izquierdaderecha", "izquierda")
            sql.AddField("orden", 23)
            sql.AddField("descripcion", "FACTURAR")
            sql.AddField("accion", "PROCEDIMIENTO")
            sql.AddField("imagen", "facturar2.jpg")
            sql.AddField("botonpadre", "")
            sql.AddField("parametro", "OPT_COBRA")
            sql.AddField("opciones", "")
            sql.Exec()
        End If
    End Sub

    ''' <summary>
    ''' Enter submits the box text. SALIR, in any letter case and ignoring surrounding spaces,
    ''' closes the window. Anything else is added as one unit at catalog price and the box is
    ''' cleared. The Down arrow replaces the text with whatever the search procedure returns.
    ''' </summary>
    Private Sub txtProducto_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtProducto.KeyUp
        If e.KeyCode = Keys.Enter Then
            If Not String.IsNullOrEmpty(txtProducto.Text) Then
                Dim sProduct As String = txtProducto.Text.Trim.ToUpper

                If sProduct = "SALIR" Then
                    Me.Close()
                    Exit Sub
                End If

                ' Price -1 tells productoNuevo to use the product's precio1. The returned status
                ' text is not displayed on this path.
                productoNuevo(txtProducto.Text, 1, -1)
                txtProducto.Text = ""
                txtProducto.Focus()
            End If
        End If

        If e.KeyCode = Keys.Down Then
            Dim t As New SQLCloud.SQLCloudTools

            ' Quotes are doubled and spaces become SQL wildcards, so "agua mineral" matches any
            ' description containing "agua" followed somewhere later by "mineral". A fixed list of
            ' article codes is left out of the results.
            Dim parametros As Object = "SELECT articulo, descrip, precio1 FROM prods WHERE prods.descrip LIKE '%" & txtProducto.Text.Replace("'", "''").Replace(" ", "%") & "%' AND prods.articulo <> 'RMOVISTAR' AND prods.articulo <> 'RTELCEL' AND prods.articulo <> 'RIUSACELL' AND prods.articulo <> 'RUNEFON' AND prods.articulo <> 'RNEXTEL' ORDER BY descrip"

            ' The query text itself is the parameter. Whatever string the procedure returns
            ' replaces the box text, so a following Enter submits it to productoNuevo.
            Dim data As String = t.RunFromDatabase("BUSCAPRODUCTOSTOUCH", ConnectionString, parametros, Uid, Estacion, AppPath)

            txtProducto.Text = data
        End If

    End Sub

    ''' <summary>
    ''' Hands the selected line to MODIFICAPARTIDA by its partvta id and then mirrors the outcome in
    ''' the grid. CANCEL leaves the row alone, DELETE removes it, and any other answer reloads the
    ''' row from partvta.
    ''' </summary>
    Private Sub dgv_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgv.MouseClick
        If dgv.SelectedRows.Count = 0 Then

        Else

            ' Cell 7 is the hidden id column, the eighth column added by formateaGrid; reordering
            ' those columns breaks this lookup.
            Dim idsalida As Integer = CInt(dgv.SelectedRows(0).Cells(7).Value)

            Dim modificaP As String = tools.RunFromDatabase("MODIFICAPARTIDA", ConnectionString, idsalida.ToString, Uid, Estacion, AppPath)

            If modificaP = "CANCEL" Then
                Exit Sub
            End If

            If modificaP = "DELETE" Then
                ' No partvta statement runs on this path. Only the grid row goes, and totals are
                ' rebuilt from the remaining rows.
                dgv.Rows.Remove(dgv.SelectedRows(0))
                calculaImporte()
                Exit Sub
            End If

            Dim partida As Object = sql.SQLTable("SELECT * FROM partvta WHERE id_salida = " & idsalida, ConnectionString)

            ' If the line no longer exists in partvta, the grid row is left as it was.
            If partida.Rows.Count = 0 Then
                Console.WriteLine("No se localizo la partida que se desea modificar")
            Else
                ' The displayed price is rebuilt from partvta with tax but without the discount, as
                ' productoNuevo shows it; calculaImporte applies the row's descuento column. For
                ' example, precio 100 and impuesto 16 give 100 * 1.16 = 116, and importe is 116 *
                ' cantidad. This local impuesto hides the field; Me.impuesto is set only by
                ' calculaImporte.
                Dim precio As Decimal = CDec(partida.Rows(0)("precio"))
                Dim impuesto As Decimal = CDec(partida.Rows(0)("impuesto"))

                precio = precio * (1 + (impuesto / 100))

                dgv.SelectedRows(0).Cells(1).Value = partida.Rows(0)("observ")
                dgv.SelectedRows(0).Cells(2).Value = partida.Rows(0)("cantidad")
                dgv.SelectedRows(0).Cells(3).Value = precio
                dgv.SelectedRows(0).Cells(4).Value = precio * partida.Rows(0)("cantidad")
                calculaImporte()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Turns left-menu clicks into actions. The URL is upper-cased and the AppPath\INTERFACE\
    ''' prefix is removed, so matching ignores case. Each recognised prefix cancels the navigation
    ''' and runs its action; any other address loads normally.
    ''' </summary>
    Private Sub Web1_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles Web1.Navigating
        Dim destino As String = ""

        destino = e.Url.OriginalString.ToUpper.Replace(AppPath.ToUpper & "\INTERFACE\", "").Trim

        ' The left menu always starts a fresh breadcrumb, so opening a submenu from here gives
        ' ">NAME" instead of appending to the old path.
        navigation = ""

        If destino.StartsWith("BOTONES") Then
            Try
                e.Cancel = True
                ' Substring(8) drops the seven letters of BOTONES and the one character after
                ' them, e.g. BOTONES_X gives X.
                Dim boton As String = destino.Substring(8)
                navigation = navigation & ">" & boton
                lastBotton = boton

                creaInterfasDerecha(boton)

            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
        End If

        If destino.StartsWith("MODIFICAR") Then
            e.Cancel = True
            ' Substring(10) skips MODIFICAR plus one character. The button editor runs, and then
            ' the left menu is redrawn so the change shows.
            Dim sboton As String = destino.Substring(10)
            modificaBoton(sboton, "IZQUIERDA", "")
            creaInterfasIzquierda()
        End If

        ' An empty button name asks the editor for a new left button.
        If destino.StartsWith("NUEVO_BOTON_IZQUIERDO") Then
            e.Cancel = True
            modificaBoton("", "IZQUIERDA", "")
            creaInterfasIzquierda()
        End If

        If destino.StartsWith("PROCEDIMIENTO") Then
            Try
                e.Cancel = True
                ' Substring(14) skips PROCEDIMIENTO plus one character; what remains is the code
                ' that ejecutaProcedimiento matches.
                Dim proc As String = destino.Substring(14)
                ejecutaProcedimiento(proc)
            Catch ex As Exception
                Console.WriteLine("Error en procedimiento: " & ex.ToString)
            End Try
        End If


        Console.WriteLine("Url izquierdo: " & destino)
    End Sub

    ''' <summary>
    ''' Dispatches a left-menu procedure code, compared in upper case; unknown codes do nothing.
    ''' Charging goes through cobraVenta, while invoicing and the cut call stored procedures
    ''' directly and ignore their answers.
    ''' </summary>
    Public Sub ejecutaProcedimiento(ByVal procedimiento As String)

        Console.WriteLine("-->" & procedimiento.ToUpper)

        Select Case procedimiento.ToUpper
            Case "OPT_COBRAR"
                cobraVenta()
            Case "OPT_FACTURAR"
                tools.RunFromDatabase("LISTADEVENTASPORFACTURAR", ConnectionString, "", Uid, Estacion, AppPath)
            Case "OPT_CORTE"
                tools.RunFromDatabase("CORTEXNET", ConnectionString, "0", Uid, Estacion, AppPath)
            Case "OPT_DESCUENTO"
                ' TOUCHDESCUENTO answers "CANCELADO" or "<authoriser>;<percent>", for example
                ' "<authoriser>;10" for 10 percent. The percent goes to every row already in the
                ' grid and its partvta line, and to descuento for lines added later.
                Dim r As Object = tools.RunFromDatabase("TOUCHDESCUENTO", ConnectionString, "0", Uid, Estacion, AppPath)

                ' Only an exact CANCELADO stops here. Any other answer must contain a semicolon,
                ' or aDesc(1) throws and the Web1 handler's Catch logs it.
                If r = "CANCELADO" Then
                    Exit Sub
                End If

                Dim aDesc() As Object
                aDesc = r.Split(";")
                autorizaDescuento = aDesc(0)
                descuento = aDesc(1)

                For Each r2 As DataGridViewRow In dgv.Rows
                    r2.Cells("descuento").Value = gf.Val2(aDesc(1))
                    sql.Reset()
                    ' Each grid row is matched to its partvta line through the hidden id column.
                    sql.CreateUpdate("partvta", "id_salida = " & r2.Cells("id").Value)
                    sql.AddField("descuento", gf.Val2(aDesc(1)))
                    sql.Exec()
                Next

                calculaImporte()

        End Select
    End Sub


    ''' <summary>
    ''' Charges the open sale. The rounded total goes to COBROTOUCH, whose answer lists the
    ''' payments; these are written to the ventas header and to flujo. Then a ticket prints when
    ''' station and company data exist, the screen and sale state are reset, and the sale is passed
    ''' on through SALVAVENTASAZURE.
    ''' </summary>
    Public Sub cobraVenta()
        Try
            If dgv.Rows.Count = 0 Then
                messages.showMessage("No se han capturado productos, es necesario tener al menos uno para cerrar la operación", "MyBusiness POS")
                Exit Sub
            End If
            Dim result As String = tools.RunFromDatabase("COBROTOUCH", ConnectionString, gf.FormatoDecimal(Math.Round(total, 2)), Uid, Estacion, AppPath)
            Console.WriteLine(result)
            ' An empty answer leaves the sale open and unchanged, with the grid and totals as they
            ' were.
            If String.IsNullOrEmpty(result) Then
                Exit Sub
            End If

            ' Payments arrive as "code,amount" pairs joined by semicolons. For example,
            ' "A,150;B,82.5" fills pago1 150, concepto1 A, pago2 82.5 and concepto2 B. Amounts are
            ' parsed with Convert.ToDecimal under the current culture.
            Dim aPagos() As String = result.Split(";")
            sql.Reset()
            ' Closing the header moves it from the TEMPSERIE series used while it was open to the
            ' branch series. It also sets no_referen to the branch's next consecutive and estado
            ' to CO.
            sql.CreateUpdate("ventas", "venta = " & Venta)
            sql.AddField("serieDocumento", Sucursal)
            ' TraeSiguiente throws if the consecutive cannot be saved. It runs while the update is
            ' still being built, so the Catch below reports the error before any ventas or flujo
            ' statement executes.
            sql.AddField("no_referen", TraeSiguiente(Sucursal))
            sql.AddField("estado", "CO")
            sql.AddField("impuesto", impuesto)
            ' The stored importe is net of tax. For example, total 232 with impuesto 32 stores
            ' 200.
            sql.AddField("importe", total - impuesto)

            Dim cuantos As Integer = 0
            For Each p As String In aPagos

                Dim aPago2() As String = p.Split(",")
                cuantos = cuantos + 1
                sql.AddField("pago" & cuantos, Convert.ToDecimal(aPago2(1)))
                sql.AddField("concepto" & cuantos, aPago2(0))
            Next

            sql.CreateQuery()
            Console.WriteLine(sql.Exec())

            For Each p As String In aPagos
                Dim aPago2() As String = p.Split(",")
                cuantos = cuantos + 1
                ' CAM entries are recorded as an egress (E) with concepto CAM. Every other payment
                ' code is recorded as an income (I) under CLIEN, with the code in concepto2.
                If aPago2(0) <> "CAM" Then
                    sql.Reset()
                    sql.CreateInsert("flujo")
                    sql.AddField("abono", 0)
                    sql.AddField("modulo", "CXC")
                    sql.AddField("concepto", "CLIEN")
                    sql.AddField("ing_eg", "I")
                    sql.AddField("fecha", Now())
                    sql.AddField("hora", Now().ToString("HH:mm:ss"))
                    sql.AddField("moneda", "MXN")
                    sql.AddField("estacion", Estacion)
                    sql.AddField("usuario", Uid)
                    sql.AddField("usufecha", Now())
                    sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
                    sql.AddField("venta", Venta)
                    sql.AddField("tipo_cam", 1)
                    sql.AddField("importe", Convert.ToDecimal(aPago2(1)))
                    sql.AddField("concepto2", aPago2(0))
                    sql.AddField("cheque", "")
                    sql.AddField("banco", "")
                    sql.Exec()
                Else
                    sql.Reset()
                    sql.CreateInsert("flujo")
                    sql.AddField("abono", 0)
                    sql.AddField("modulo", "CXC")
                    sql.AddField("concepto", "CAM")
                    sql.AddField("ing_eg", "E")
                    sql.AddField("fecha", Now())
                    sql.AddField("hora", Now().ToString("HH:mm:ss"))
                    sql.AddField("moneda", "MXN")
                    sql.AddField("estacion", Estacion)
                    sql.AddField("usuario", Uid)
                    sql.AddField("usufecha", Now())
                    sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
                    sql.AddField("venta", Venta)
                    sql.AddField("tipo_cam", 1)
                    sql.AddField("importe", Convert.ToDecimal(aPago2(1)))
                    sql.AddField("concepto2", "CAM")
                    sql.AddField("cheque", "")
                    sql.AddField("banco", "")
                    sql.Exec()
                End If
            Next

            Dim ticket2 As Object = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Estacion.Replace("'", "''") & "'", ConnectionString)
            Dim t As Object = sql.SQLTable("SELECT * FROM econfig", ConnectionString)
            ' When the station or econfig has no row, no ticket is printed; the sale is already
            ' marked CO and its flujo rows are written, so the terminal is still cleared for the
            ' next sale.
            If ticket2.Rows.Count = 0 Then
                Console.WriteLine("No se han establecido datos para la estación: " & Estacion)
            ElseIf t.Rows.Count = 0 Then
                Console.WriteLine("No se han establecido datos de la empresa")
            Else
                Dim fTicket As DataRow = ticket2.Rows(0)
                Dim enc As DataRow = t.Rows(0)

                ' Parameters are joined with "?" markers: the company name, the printer from the
                ' station's pticket column, and the sale number. This must be built before Venta
                ' is reset below.
                Dim parametros As Object = "?Empresa=" & enc("empresa") & "?PorPantalla=0?Impresora=" & fTicket("pticket") & "?Venta=" & Venta & "?TotalConLetra=?DiseniandoMe=NO?DesglosarImpuesto=SI"

                Console.WriteLine("Printing Ticket... " & tools.RunFromDatabase("TICKETTOUCH", ConnectionString, parametros, Uid, Estacion, AppPath))
            End If

            ' Resetting Venta to 0 makes the next productoNuevo call look up venta 0 and, when no
            ' header has that number, open a new one.
            Venta = 0
            total = 0
            impuesto = 0
            descuento = 0
            autorizaDescuento = ""
            txtTotal.Text = 0
            dgv.Rows.Clear()

            ' This call runs after the reset and is sent an empty parameter.
            Console.WriteLine("Enviado venta: " & tools.RunFromDatabase("SALVAVENTASAZURE", ConnectionString, "", Uid, Estacion, AppPath))


        Catch ex As Exception
            ' Statements already executed before an exception stay in the database; the user only
            ' gets the message.
            Console.WriteLine("Error al enviar a imprimir: " & ex.ToString)
            messages.showMessage("Error al cobrar la venta: " & ex.Message, "MyBusiness POS")
        End Try


    End Sub

    ''' <summary>
    ''' Opens the button editor procedure with "unit,boton,side,parent" joined by commas into one
    ''' parameter. An empty boton requests a new button, and the station is sent empty. Callers
    ''' redraw the pane afterwards.
    ''' </summary>
    Public Sub modificaBoton(ByVal boton As String, ByVal izquierdaderecha As String, ByVal botonPadre As String)
        Dim tools As New SQLCloud.SQLCloudTools

        Console.WriteLine("------>" & tools.RunFromDatabase("BOTONESTOUCH", ConnectionString, unidadDeNegocio & "," & boton & "," & izquierdaderecha & "," & botonPadre, Uid, "", AppPath))
    End Sub

    ''' <summary>
    ''' Handles right-pane clicks the same way Web1_Navigating handles left-pane clicks, except that
    ''' navigation appends each opened submenu here. Besides submenus, it adds products, opens and
    ''' edits option lists, confirms options and edits right buttons. Focus returns to the product
    ''' box at the end, except on paths that exit early.
    ''' </summary>
    Private Sub Web2_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles Web2.Navigating
        Dim destino As String = ""

        destino = e.Url.OriginalString.ToUpper.Replace(AppPath.ToUpper & "\INTERFACE\", "").Trim

        If destino.StartsWith("BOTONES") Then
            Try
                e.Cancel = True
                Dim sboton As String = destino.Substring(8)
                lastBotton = sboton
                navigation = navigation & ">" & sboton

                creaInterfasDerecha(sboton)

            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
        End If


        If destino.StartsWith("PRODUCTO") Then
            Try
                e.Cancel = True
                ' Substring(9) skips PRODUCTO plus one character. The product added is the
                ' button's parametro column, not the button's name.
                Dim sProduct As String = destino.Substring(9)
                Dim dt As Object = sql.SQLTable("SELECT * FROM touchscreen WHERE unidadDeNegocio = '" & unidadDeNegocio.Replace("'", "''") & "' AND boton = '" & sProduct.Replace("'", "''") & "'", ConnectionString)
                Console.WriteLine(dt.Rows.Count.ToString)

                If dt.Rows.Count = 0 Then
                    lblMensajes.Text = "Botón no localizado"
                    Exit Sub
                End If

                ' The label shows productoNuevo's "Ok." or its error text.
                lblMensajes.Text = productoNuevo(dt.Rows(0)("parametro"), 1, -1)

            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
        End If


        If destino.StartsWith("OPCIONES") Then
            Try
                e.Cancel = True
                Dim sboton As String = destino.Substring(9)

                ' Clearing the list makes creaInterfasOpciones reload the options from the
                ' database, which drops any quantities picked earlier.
                opcionesButton.Clear()

                creaInterfasOpciones(sboton)

            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
        End If


        If destino.StartsWith("OPCIONDETALLE") Then
            Try
                e.Cancel = True

                ' Option buttons are named by their touchopcionesdetalle id, so the text after
                ' OPCIONDETALLE plus one character is that id, e.g. OPCIONDETALLE_37 gives 37.
                Dim btAseleccionar As touchScreen.Button
                For Each bt As touchScreen.Button In opcionesButton
                    If bt.ButtonName = destino.Substring(14) Then
                        btAseleccionar = bt
                        Exit For
                    End If
                Next

                Dim sboton As String = destino.Substring(14)
                Console.WriteLine("Boton-->" & sboton)

                Dim idOpcion As Integer
                ' A non-numeric id is reported before any query uses it.
                If Not Integer.TryParse(sboton, idOpcion) Then
                    messages.showMessage("No se encontro la opción seleccionada: " & sboton, "MyBusiness POS")
                    Exit Sub
                End If

                Dim opcion As Object = sql.SQLTable("SELECT * FROM touchopcionesdetalle WHERE id = " & idOpcion, ConnectionString)
                If opcion.Rows.Count = 0 Then
                    messages.showMessage("No se encontro la opción seleccionada: " & sboton, "MyBusiness POS")
                    Exit Sub
                End If

                ' touchopciones holds the group header. Its cantidad goes to the detail dialog
                ' together with the button's current quantity, price and text.
                Dim opcionesH As Object = sql.SQLTable("SELECT * FROM touchopciones WHERE id = " & opcion.Rows(0)("id_opcion"), ConnectionString)
                If opcionesH.Rows.Count = 0 Then
                    messages.showMessage("los datos de la opcion seleccionada han sido borrados: " & opcion.Rows(0)("id_opcion"), "MyBusiness POS")
                    Exit Sub
                End If

                ' Without a matching button in the list, no dialog opens even though the option
                ' rows exist.
                If btAseleccionar Is Nothing Then
                    Exit Sub
                End If

                Dim f As New frmDetalleOpciones(destino, btAseleccionar.cantidad, btAseleccionar.precio, btAseleccionar.ButtonText, opcionesH.Rows(0)("cantidad"), opcionesButton)

                f.ShowDialog()

                ' opcionesButton is not cleared here, so the redraw shows the values in the list
                ' handed to the dialog rather than fresh database values.
                creaInterfasOpciones(opcion.Rows(0)("boton"))

            Catch ex As Exception
                Console.WriteLine("OPCIONDETALLE " & ex.ToString)
            End Try


        End If


        ' This adds the base product at its catalog price, then adds one line per option whose
        ' detail row still exists and whose chosen quantity is above zero, at the button's price
        ' and with that quantity. Afterwards the selection is cleared and the last submenu is
        ' shown again.
        If destino.StartsWith("OPCIONCOMMAND_DISPARAROPCIONES") Then
            Try
                e.Cancel = True
                Dim r As Object = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio.Replace("'", "''") & "' AND boton = '" & destino.Replace("OPCIONCOMMAND_DISPARAROPCIONES_", "").Replace("'", "''") & "'", ConnectionString)
                If r.Rows.Count = 0 Then
                    messages.showMessage("El boton buscado no se pudo localizar: " & destino.Replace("OPCIONCOMMAND_DISPARAROPCIONES_", ""), "MyBusiness POS")
                    Exit Sub
                End If

                Dim prod As String = r.Rows(0)("parametro")

                productoNuevo(prod, 1, -1)

                For Each b As touchScreen.Button In opcionesButton
                    ' A quantity of 0 or less skips the option. The price is the button's own, so
                    ' a price of 0 adds the option free, because productoNuevo falls back to the
                    ' catalog price only below 0.
                    Dim vops As Object = sql.SQLTable("SELECT * FROM touchopcionesdetalle WHERE id = " & b.ButtonName, ConnectionString)

                    If vops.Rows.Count > 0 AndAlso b.cantidad > 0 Then
                        productoNuevo(vops.Rows(0)("articulo"), b.cantidad, b.precio)
                    End If

                Next

                opcionesButton.Clear()
                ' Returns to the submenu that held the configured product.
                creaInterfasDerecha(lastBotton)

            Catch ex As Exception
                Console.WriteLine("OPCIONCOMMAND_DISPARAROPCIONES: " & ex.ToString())
            End Try
        End If

        If destino.StartsWith("MODIFICAR") Then
            e.Cancel = True
            Dim sboton As String = destino.Substring(10)
            Console.WriteLine("-->" & sboton)
            ' Right-pane edits use side DERECHA and redraw the current submenu so the change
            ' shows.
            modificaBoton(sboton, "DERECHA", "")
            creaInterfasDerecha(lastBotton)
        End If

        If destino.StartsWith("NUEVO_BOTON_DERECHO") Then
            e.Cancel = True
            ' A new right button gets the current submenu as its parent, so it appears in the
            ' submenu where it was requested.
            modificaBoton("", "DERECHA", lastBotton)
            Console.WriteLine(lastBotton)
            creaInterfasDerecha(lastBotton)
        End If

        Console.WriteLine(destino)

        txtProducto.Focus()
    End Sub

    ''' <summary>
    ''' Creates the eight grid columns in the fixed order that AddRow fills by position and
    ''' dgv_MouseClick reads by index: sku 0, descripcion 1, cantidad 2, precio 3, importe 4,
    ''' descuento 5, impuesto 6, id 7. Other methods read descuento, impuesto, importe and id by
    ''' name.
    ''' </summary>
    Public Sub formateaGrid()
        Dim indice As Integer
        indice = dgv.Columns.Add("sku", "SKU")
        dgv.Columns.Item(indice).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        indice = dgv.Columns.Add("descripcion", "DESCRIPCIÓN")
        dgv.Columns.Item(indice).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        indice = dgv.Columns.Add("cantidad", "Cantidad")
        dgv.Columns.Item(indice).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        indice = dgv.Columns.Add("precio", "Precio")
        dgv.Columns.Item(indice).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        ' Format c shows the value as currency in the current culture.
        dgv.Columns.Item(indice).DefaultCellStyle.Format = "c"
        dgv.Columns.Item(indice).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        indice = dgv.Columns.Add("importe", "Importe")
        dgv.Columns.Item(indice).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        dgv.Columns.Item(indice).DefaultCellStyle.Format = "c"
        dgv.Columns.Item(indice).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        indice = dgv.Columns.Add("descuento", "Descuento")
        dgv.Columns.Item(indice).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        ' The tax rate and partvta id columns are hidden; calculaImporte and
        ' dgv_MouseClick read them.
        indice = dgv.Columns.Add("impuesto", "impuesto")
        dgv.Columns.Item(indice).Visible = False

        indice = dgv.Columns.Add("id", "id")
        dgv.Columns.Item(indice).Visible = False

        ' Full-row selection lets dgv_MouseClick read SelectedRows(0) after a click on any cell.
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect

    End Sub

    ''' <summary>
    ''' Values go in by position, so their order must match the columns created by formateaGrid.
    ''' </summary>
    Sub AddRow(sku As String, descripcion As String, cantidad As Decimal, precio As Decimal, importe As Decimal, descuento As Decimal, impuesto As Decimal, id As Integer)
        dgv.Rows.Add(New Object() {sku, descripcion, cantidad, precio, importe, descuento, impuesto, id})
    End Sub

    ''' <summary>
    ''' Rebuilds the left menu from this unit's left-side touchscreen rows, sorted by orden, and
    ''' draws it into Web1 under the title MENU GENERAL. Each button's image file is taken from
    ''' AppPath\interface\imagenes using its imagen column.
    ''' </summary>
    Private Sub creaInterfasIzquierda()
        Dim w As Object = New touchScreen.interfaceWeb(esSupervisor)
        Dim dt As Object = sql.SQLTable("SELECT * FROM touchscreen WHERE unidadDeNegocio = '" & unidadDeNegocio & "' AND izquierdaderecha = 'izquierda' ORDER BY orden", ConnectionString)

        For Each r As DataRow In dt.Rows
            w.AddLeftButton(r("boton"), r("descripcion"), AppPath & "\interface\imagenes\" & r("imagen"), r("accion"))
        Next
        w.createLeft(AppPath, "MENU GENERAL", Web1)

        txtProducto.Focus()
    End Sub

    ''' <summary>
    ''' Option choices for the product being configured. The list outlives a single redraw, so
    ''' picked quantities survive; Web2_Navigating clears it when options are opened and again after
    ''' confirming.
    ''' </summary>
    Public opcionesButton As New List(Of touchScreen.Button)
    ''' <summary>
    ''' Draws the option picker for one product button. The first button confirms: its name
    ''' DISPARAROPCIONES_ plus the button, with action OPCIONCOMMAND, together spell the prefix that
    ''' Web2_Navigating handles. It reads base.Rows(0), so a missing touchscreen row throws and the
    ''' calling handler's Catch logs it.
    ''' </summary>
    Private Sub creaInterfasOpciones(botonName As String)
        Dim w As Object = New touchScreen.interfaceWeb(esSupervisor)

        w.backGroundImage = AppPath & "\interface\imagenes\logo.jpg"

        Dim base As DataTable = sql.SQLTable("SELECT * FROM touchscreen WHERE unidaddenegocio = '" & unidadDeNegocio.Replace("'", "''") & "' AND boton = '" & botonName.Replace("'", "''") & "'", ConnectionString)

        w.AddRightButton("DISPARAROPCIONES_" & botonName, "CONFIRMAR :" & base.Rows(0)("descripcion"), AppPath & "\interface\imagenes\execute.png", "OPCIONCOMMAND")

        ' An empty list means a fresh start: every detail of every option group for this button is
        ' both recorded in opcionesButton and drawn. Otherwise the recorded list is redrawn as it
        ' stands, which keeps edited quantities and prices.
        If opcionesButton.Count = 0 Then
            Dim r As DataTable = sql.SQLTable("SELECT * FROM touchopciones WHERE unidaddenegocio = '" & unidadDeNegocio.Replace("'", "''") & "' AND boton = '" & botonName.Replace("'", "''") & "'", ConnectionString)

            For Each r2 As DataRow In r.Rows
                Dim vops As DataTable = sql.SQLTable("SELECT * FROM touchopcionesdetalle WHERE id_opcion = " & r2("id"), ConnectionString)

                For Each o As DataRow In vops.Rows
                    Dim prec As Decimal = CDec(o("precio"))

                    AddButtonOpciones("" & o("id"), o("Observaciones"), AppPath & "\interface\imagenes\comandas.png", "OPCIONDETALLE", prec, CDec(o("Cantidad")), CBool(o("forzoso")))

                    ' The label stacks the name, quantity, price in currency format and the forced
                    ' flag on separate lines.
                    w.AddOptionsButton("" & o("id"), o("Observaciones") & "<br/>Cantidad " & o("Cantidad") & "<br/> Precio:" & prec.ToString("c2") & "<br/> Forzoso: " & o("forzoso"), AppPath & "\interface\imagenes\comandas.png", "OPCIONDETALLE", o("precio"), o("cantidad"), o("forzoso"))
                Next


            Next
        Else
            For Each b As touchScreen.Button In opcionesButton
                w.AddOptionsButton(b.ButtonName, b.ButtonText & "<br/>Cantidad " & b.cantidad & "<br/> Precio:" & b.precio.ToString("c2") & "<br/> Forzoso: " & b.forzoso, AppPath & "\interface\imagenes\comandas.png", "OPCIONDETALLE", b.precio, b.cantidad, b.forzoso)
            Next
        End If

        w.createRight(AppPath, navigation, Web2)

        txtProducto.Focus()
    End Sub

    Public Sub AddButtonOpciones(name As String, Text As String, image As String, action As String, precio As Decimal, cantidad As Decimal, forzoso As Boolean)
        Dim novo As New touchScreen.Button
        novo.ButtonName = name
        novo.ButtonText = Text
        novo.ButtonImage = image
        novo.actionType = action
        novo.precio = precio
        novo.cantidad = cantidad
        novo.forzoso = forzoso

        opcionesButton.Add(novo)
    End Sub


    ''' <summary>
    ''' Draws the children of a submenu: right-side touchscreen rows whose botonpadre equals
    ''' botonName, sorted by orden. No unit filter applies, so rows from every unit are included.
    ''' The current breadcrumb is passed along with Web2.
    ''' </summary>
    Private Sub creaInterfasDerecha(ByVal botonName As String)
        Dim web As Object = New touchScreen.interfaceWeb(esSupervisor)

        web.backGroundImage = AppPath & "\interface\imagenes\logo.jpg"

        Dim ds As DataTable = sql.SQLTable("SELECT * FROM touchscreen WHERE izquierdaderecha = 'derecha' AND botonpadre = '" & botonName.Replace("'", "''") & "' ORDER BY orden", ConnectionString)
        For Each r As DataRow In ds.Rows
            web.AddRightButton(r("boton"), r("descripcion"), AppPath & "\interface\imagenes\" & r("imagen"), r("accion"))
        Next

        web.createRight(AppPath, navigation, Web2)
        txtProducto.Focus()
    End Sub

    ''' <summary>
    ''' Adds one line to the open sale and returns "Ok." or an error text; it never throws, because
    ''' every exception becomes an error string. It resolves the code, opens the ventas header if
    ''' needed, checks the tax code, inserts the partvta line, adds the grid row and rebuilds
    ''' totals. A precio below 0 means the catalog precio1; 0 or more is used as given.
    ''' </summary>
    Function productoNuevo(ByVal sProducto As String, ByVal cantidad As Decimal, ByVal precio As Decimal) As String
        Try
            Dim tools As New SQLCloud.SQLCloudTools

            Dim xClave As String = ""
            Dim xCantidad As Integer = 1
            Dim prCantidad As String = ""
            Dim prDescrip As String = ""

            Dim rs As Object = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & sProducto.Replace("'", "''") & "'", ConnectionString)
            ' A code not found as articulo is tried as an alternate code in clavesadd, which maps
            ' it to a real articulo before prods is read again.
            If rs.Rows.Count = 0 Then
                Dim rs2 As Object = sql.SQLTable("SELECT * FROM clavesadd WHERE clave = '" & sProducto.Replace("'", "''") & "'", ConnectionString)
                If rs2.Rows.Count > 0 Then
                    sProducto = rs2.Rows(0)("articulo")
                    xClave = rs2.Rows(0)("clave")
                    xCantidad = rs2.Rows(0)("cantidad")
                    prCantidad = rs2.Rows(0)("prCantidad")
                    rs = sql.SQLTable("SELECT * FROM prods WHERE articulo = '" & sProducto.Replace("'", "''") & "'", ConnectionString)
                End If
                If rs.Rows.Count = 0 Then
                    Return "Error: Producto no encontrado"
                End If
            End If

            '**SALVA VENTA SI NO ES que aun no la fabrica*'
            Dim v As Object = sql.SQLTable("SELECT * FROM ventas WHERE venta = " & Venta, ConnectionString)
            ' The header is created only for the first line of a sale. It starts in series
            ' TEMPSERIE with estado PE and zero amounts, and cobraVenta fills in the rest.
            If v.Rows.Count = 0 Then
                sql.Reset()
                sql.CreateInsert("ventas")
                sql.AddField("ocupado", 1)
                sql.AddField("tipo_doc", "REM")
                sql.AddField("serieDocumento", "TEMPSERIE")
                sql.AddField("no_referen", TraeSiguiente("TEMPSERIE"))
                sql.AddField("f_emision", Now())
                sql.AddField("f_venc", Now())
                sql.AddField("cliente", "SYS")
                sql.AddField("vend", "SYS")
                sql.AddField("importe", 0)
                sql.AddField("descuento", descuento)
                sql.AddField("impuesto", 0)
                sql.AddField("precio", 1)
                sql.AddField("costo", 0)
                sql.AddField("almacen", 1)
                sql.AddField("estado", "PE")
                sql.AddField("observ", "")
                sql.AddField("tipo_cam", 1)
                sql.AddField("moneda", "MXN")
                sql.AddField("desc1", 0)
                sql.AddField("desc2", 0)
                sql.AddField("desc3", 0)
                sql.AddField("desc4", 0)
                sql.AddField("desc5", 0)
                sql.AddField("datos", "")
                sql.AddField("enfac", 0)
                sql.AddField("ventaref", 0)
                sql.AddField("cierre", 0)
                sql.AddField("cierretienda", 0)
                sql.AddField("desglose", 1)
                sql.AddField("cobranza", 1)
                sql.AddField("usuario", Uid)
                sql.AddField("usufecha", Now().ToString("yyyy-MM-dd"))
                sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
                sql.AddField("auto", 0)
                sql.AddField("relacion", 0)
                sql.AddField("pedcli", 0)
                sql.AddField("pemb", 0)
                sql.AddField("datemb", 0)
                sql.AddField("aplicardes", 1)
                sql.AddField("tipoVenta", "")
                sql.AddField("exportado", 0)
                sql.AddField("sucursal", Sucursal)
                sql.AddField("ventasuc", 0)
                sql.AddField("pago1", 0)
                sql.AddField("pago2", 0)
                sql.AddField("pago3", 0)
                sql.AddField("pago4", 0)
                sql.AddField("concepto1", "")
                sql.AddField("concepto2", "")
                sql.AddField("concepto3", "")
                sql.AddField("concepto4", "")
                sql.AddField("comision", 0)
                sql.AddField("ventaorigen", 0)
                sql.AddField("diario", 0)
                sql.AddField("caja", Estacion)
                sql.AddField("OrigenDev", 0)
                sql.AddField("corte", "N")
                sql.AddField("impreso", 0)
                sql.AddField("estacion", Estacion)
                sql.AddField("interes", 0)
                sql.AddField("redondeo", 0)
                sql.AddField("ticket", 1)
                sql.AddField("importar", 0)
                sql.AddField("sucremota", "Local")
                sql.AddField("ventaremota", 0)
                sql.AddField("comodin", "")
                sql.AddField("iespecial", 0)
                sql.AddField("nodesglosedetalle", 0)
                sql.AddField("transporte", "")
                sql.AddField("repartidor", "")
                sql.AddField("horasalida", "")
                sql.AddField("horaregreso", "")
                sql.AddField("comisiontel", 0)
                sql.AddField("verificado", 0)
                sql.AddField("donativo", 0)
                sql.AddField("pagado", 0)
                sql.AddField("comodin1", 0)
                sql.AddField("comodin2", 0)
                sql.AddField("comodin3", 0)
                sql.AddField("comodin4", 0)
                sql.AddField("pregunta1", "")
                sql.AddField("pregunta2", "")
                sql.AddField("pregunta3", "")
                sql.AddField("pregunta4", "")
                sql.AddField("pregunta5", "")
                sql.AddField("paraconcentrador", 0)
                sql.AddField("archivoFE", "")
                sql.AddField("tocken", "")
                sql.AddField("noAprobacion", "")
                sql.AddField("importeLetra", "")
                sql.AddField("foliocaducidad", "")
                sql.AddField("pedimentos", "")
                sql.AddField("UUID", "")
                sql.AddField("comprobanteXML", "")

                ' On success SQLExec_id answers "Ok." followed by the new id, e.g. "Ok.1234" makes
                ' Venta 1234; any other answer aborts before a line is written. An answer shorter
                ' than three characters makes Substring throw, which the Catch turns into an error
                ' string.
                Dim sqlf As String = sql.SQLExec_id(sql.CreateQuery())
                Console.WriteLine("Salva venta:" & sqlf)
                If Not sqlf.Substring(0, 3) = "Ok." Then
                    Return "Error al salvar la venta, por favor intentelo de nuevo, no se realizo ninguna operación: " & sqlf
                End If

                Venta = Val2(sqlf.Substring(3))
            End If


            ' The product's impuesto code must exist in impuestos. Its valor is the tax percent
            ' used for both the line and the grid row.
            Dim im As Object = sql.SQLTable("SELECT * FROM impuestos WHERE impuesto = '" & rs.Rows(0)("impuesto") & "'", ConnectionString)
            If im.Rows.Count = 0 Then
                Return "Error al salvar la venta, el impuesto indicado en el producto no existe en el catálogo de impuestos"
            End If

            sql.Reset()
            sql.CreateInsert("partvta")
            sql.AddField("venta", Venta)
            sql.AddField("tipo_doc", "REM")
            sql.AddField("serieDocumento", "")
            sql.AddField("articulo", sProducto)
            sql.AddField("cantidad", cantidad)
            If precio >= 0 Then
                sql.AddField("precio", precio)
            Else
                sql.AddField("precio", rs.Rows(0)("precio1"))
            End If

            sql.AddField("costo", rs.Rows(0)("costo"))
            sql.AddField("descuento", descuento)
            sql.AddField("impuesto", im.Rows(0)("valor"))

            sql.AddField("observ", rs.Rows(0)("descrip"))
            sql.AddField("partida", 0)
            sql.AddField("usuario", Uid)
            sql.AddField("usufecha", Now().ToString("yyyy-MM-dd"))
            sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
            sql.AddField("almacen", 1)
            sql.AddField("lista", 1)
            sql.AddField("clave", xClave)
            sql.AddField("prCantidad", xCantidad)
            sql.AddField("prDescrip", prCantidad)
            sql.AddField("caja", Estacion)
            sql.AddField("devolucion", 0)
            sql.AddField("devconf", 0)
            sql.AddField("id_entrada", 0)
            sql.AddField("invent", 1)

            ' The importe stored in partvta is price times quantity before tax, e.g. 100 * 3 =
            ' 300, while the grid row shows the taxed amount.
            sql.AddField("importe", If(precio >= 0, precio, CDec(rs.Rows(0)("precio1"))) * cantidad)
            sql.AddField("kit", rs.Rows(0)("kit"))
            sql.AddField("costo_u", rs.Rows(0)("costo_u"))
            sql.AddField("iespecial", 0)
            sql.AddField("puntadas", 0)
            sql.AddField("colores", 0)
            sql.AddField("verificado", 0)
            sql.AddField("donativo", 0)
            sql.AddField("a01", 0)
            sql.AddField("peso", 0)
            sql.AddField("lote", "")
            sql.AddField("iepslitro", 0)
            sql.AddField("guid", "")

            Dim respuesta As String = sql.SQLExec_id(sql.CreateQuery())

            If Not respuesta.Substring(0, 3) = "Ok." Then
                Return "Error al salvar el producto, por favor intentelo de nuevo, no se realizo ninguna operación: " & respuesta
            End If

            ' The new partvta id goes into the hidden grid column, so discounts and edits can find
            ' this line later.
            Dim id_partida As Integer = Val2(respuesta.Substring(3))

            If Not respuesta.Substring(0, 3) = "Ok." Then
                Return "Error al salvar la partida de la venta, por favor intentelo de nuevo, no se realizo ninguna operación: " & respuesta
            End If

            Dim precio2 As Decimal = 0
            If precio >= 0 Then
                precio2 = precio
            Else
                precio2 = rs.Rows(0)("precio1")
            End If

            ' This is the tax-inclusive unit price. For example, 50 with tax 8 gives 54, and the
            ' row's importe is 54 times cantidad, 162 for a quantity of 3.
            Dim importe As Decimal = precio2 * (1 + (im.Rows(0)("valor") / 100))

            AddRow(rs.Rows(0)("articulo"), rs.Rows(0)("descrip"), cantidad, importe, importe * cantidad, descuento, im.Rows(0)("valor"), id_partida)

            calculaImporte()

            Return "Ok."

        Catch ex As Exception
            Return "Error al salvar la operación de venta: " & ex.ToString
        End Try
    End Function


    ''' <summary>
    ''' Returns the next consecutive number for the key Campo from consec and stores it. With no
    ''' row, it inserts 1 and returns 1; otherwise it writes consec + 1 and returns that, so a
    ''' stored 41 becomes 42 and 42 is returned. Any answer other than "Ok." throws, so callers stop
    ''' before using a number that was not saved.
    ''' </summary>
    Function TraeSiguiente(ByVal Campo As String) As Long
        Dim c As Object = sql.SQLTable("SELECT dato,consec FROM consec WHERE dato = '" & Campo.Replace("'", "''") & "'", ConnectionString)
        If c.Rows.Count = 0 Then
            Dim cons As Object
            cons = sql.SQLExec("INSERT INTO  consec  ( consec, dato) VALUES (1, '" & Campo.Replace("'", "''") & "')")

            Console.WriteLine(cons)
            If cons <> "Ok." Then
                Throw New Exception("Ocurrio un error al actualizar los consecutivos: " & cons)
            End If
            Return 1

        Else
            Dim cons As Object = sql.SQLExec("UPDATE consec SET consec = " & c.Rows(0)("Consec") + 1 & " WHERE dato = '" & Campo.Replace("'", "''") & "'")
            If cons <> "Ok." Then
                Throw New Exception("Ocurrio un error al actualizar los consecutivos.")
            End If
            Return c.Rows(0)("Consec") + 1
        End If
    End Function

    ''' <summary>
    ''' descuento is a percentage that productoNuevo writes to every new header and line. cobraVenta
    ''' resets it, with its authoriser, once the sale is charged.
    ''' </summary>
    Public maxCantidad As Decimal = 0
    Public descuento As Decimal = 0
    Public autorizaDescuento As String = ""

    ''' <summary>
    ''' Totals are rebuilt from the grid on every call rather than kept as running sums, so any
    ''' change to a row must be followed by a call here. Each row's importe is already
    ''' tax-inclusive, and the discount is applied only at this point. For example, a line with
    ''' price 100, tax 16 and quantity 2 has importe 232. A 10 percent discount makes it add 232 *
    ''' 0.9 = 208.8 to total, while the tax sum gets the tax held in that amount, 208.8 * 16 / 116 =
    ''' 28.8. An empty grid gives 0 for both.
    ''' </summary>
    Public Sub calculaImporte()
        Dim total As Decimal = 0
        Dim impuesto As Decimal = 0
        For Each r As DataGridViewRow In dgv.Rows

            total += (r.Cells("importe").Value * (1 - (r.Cells("descuento").Value / 100)))
            impuesto += (r.Cells("importe").Value * (1 - (r.Cells("descuento").Value / 100))) * r.Cells("impuesto").Value / (100 + r.Cells("impuesto").Value)

        Next
        ' The fields are assigned only after the loop finishes. cobraVenta charges Me.total and
        ' records Me.impuesto on the header.
        Me.total = total
        Me.impuesto = impuesto
        ' c2 formats the total as currency with two decimals in the current culture.
        txtTotal.Text = total.ToString("c2")

        Console.WriteLine(Me.impuesto.ToString)
    End Sub

End Class
