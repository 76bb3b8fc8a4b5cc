' Audits each branch (sucursal) listed in a central SQL Server database against an SQLCloud
' account, and maintains report layouts stored in that cloud account. formateaGrid defines the
' grid columns and AddRow fills one row per branch from the central sucursal table.
' analizaSucursal then opens that branch's own SQL Server, compares its sales for the chosen date
' range with the cloud total, and colours the row by the result. The update path copies rows of
' the central formatosdelta table into every branch whose stored version differs from the version
' field, and stamps the branch when the copy succeeds. Background threads walk the grid but hand
' each row back to the form's thread with Invoke, while each report button logs in to the cloud,
' runs a date-filtered query, reopens the saved layout by name and writes the edited layout back.
Imports SQLCloud
Imports System.Threading

Public Class MainClass
    ''' <summary>
    ''' Connection to the central database that holds the sucursal and formatosdelta tables. It is
    ''' used for grid loading, for branch lookups and for the version and dispositivo updates,
    ''' always from the form's thread.
    ''' </summary>
    Public sql As New SQLCloud.SQLServerTools
    ''' <summary>
    ''' Main connects with whatever value this holds when it runs. Every central query also passes
    ''' it explicitly as its second argument.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' tr runs the sales analysis and tr1 runs the format update; each click replaces the reference
    ''' with a new thread.
    ''' </summary>
    Public tr, tr1 As Thread
    Public AppPath As String
    ''' <summary>
    ''' Stamped into sucursal.version when a branch update succeeds. iniciaGridActualizacion lists
    ''' only branches whose version is NULL or different from this value.
    ''' </summary>
    Public version As Integer = 1


    ''' <summary>
    ''' InitializeComponent must run first because iniciaGrid adds columns and rows to dgv. An
    ''' exception while loading the grid is only logged, so the form is still shown with whatever
    ''' rows were added before the failure.
    ''' </summary>
    Public Sub Main()

        InitializeComponent()
        sql.SetConnection(ConnectionString)
        Try
            sql.SetConnection(ConnectionString)
            iniciaGrid()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
        Me.Show()

    End Sub


    ''' <summary>
    ''' Runs on tr. Parallel.For returns only after every iteration ends, so the message box appears
    ''' once all rows are done. An exception in any iteration ends up in the Catch and is only
    ''' logged, and then no message box is shown.
    ''' </summary>
    Public Sub cloudOperations()
        Try


            ' Each grid row is analysed as a separate iteration, in no fixed order, on the form's
            ' thread: the grid is drawn by a library that is not thread-safe.
            Parallel.For(0, dgv.Rows.Count, _
                       Sub(Index)
                           Console.WriteLine(Index)
                           ' Invoke blocks this worker until analizaSucursal finishes on the
                           ' form's thread, so rows are analysed one at a time even though the
                           ' loop is parallel.
                           dgv.Invoke(Sub() analizaSucursal(dgv.Rows(Index)))

                       End Sub)

            MsgBox("Proceso terminado...", MsgBoxStyle.Exclamation)


        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each click starts a new analysis thread and overwrites tr. A thread started earlier keeps
    ''' running, and btnCancelar can no longer reach it.
    ''' </summary>
    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click

        tr = New Thread(AddressOf cloudOperations)
        tr.Start()


    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Only the analysis thread held in tr is affected; the format update thread in tr1 is
        ' never aborted here.
        If tr IsNot Nothing Then tr.Abort()
    End Sub

    ''' <summary>
    ''' The grid is rebuilt on the form's thread before tr1 starts, so the worker iterates only over
    ''' branches whose version is pending.
    ''' </summary>
    Private Sub btnProcesos_Click(sender As Object, e As EventArgs) Handles btnProcesos.Click

        iniciaGridActualizacion()
        tr1 = New Thread(AddressOf actualizaProcesos)
        tr1.Start()

    End Sub


    ''' <summary>
    ''' Analyses the first selected row synchronously on the form's thread. The form stays
    ''' unresponsive until the analysis ends, and the title keeps the branch name afterwards.
    ''' </summary>
    Private Sub dgv_DoubleClick(sender As Object, e As EventArgs) Handles dgv.DoubleClick

        If dgv.SelectedRows.Count = 0 Then Exit Sub

        Me.Text = "Analizando: " + dgv.SelectedRows(0).Cells("Sucursal").Value.ToString
        analizaSucursal(dgv.SelectedRows(0))

        MsgBox("Proceso de analisis terminado...", MsgBoxStyle.Exclamation)

    End Sub

    ''' <summary>
    ''' Builds the kardex (inventory movement) report from movsinvconcentrado. It then opens the
    ''' saved KARDEX layout, if one exists, over the fresh data and stores the resulting layout back
    ''' in the reportes table.
    ''' </summary>
    Private Sub btnKardex_Click(sender As Object, e As EventArgs) Handles btnKardex.Click
        Dim rp As New ReportesCLOUD
        Dim cmdText As String = ""


        cmdText = "SELECT "
        cmdText += "movsinvconcentrado.areadenegocio As Agencia_ID,"
        cmdText += "movsinvconcentrado.ARTICULO As Producto_ID, "
        cmdText += "movsinvconcentrado.tipo_movim As MotivoMovimiento_ID, "
        cmdText += "movsinvconcentrado.tipodescripcion As MotivoMovimiento_DS, "
        ' The literal codes '90020' and '90021' are returned as they stand for outgoing ('SA') and
        ' incoming rows.
        cmdText += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN '90020' ELSE '90021' END As TipoMovimiento_ID, "
        cmdText += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN 'SALIDAS DE INVENTARIO' ELSE 'ENTRADAS DE INVENTARIO' END As TipoMovimiento_DS, "
        cmdText += "movsinvconcentrado.F_MOVIM As Fecha, "
        ' Outgoing rows are negated so the report can sum them directly. For example, OPERACION
        ' 'SA', CANTIDAD 5 and PRECIO_VTA 10 give Cantidad -5 and Monto -50, while 'EN' gives 5
        ' and 50.
        cmdText += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN (movsinvconcentrado.CANTIDAD * -1) ELSE movsinvconcentrado.CANTIDAD END As Cantidad, "
        cmdText += "movsinvconcentrado.PRECIO_VTA * CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN (movsinvconcentrado.CANTIDAD * -1) ELSE movsinvconcentrado.CANTIDAD END As Monto, "
        cmdText += "movsinvconcentrado.EXISTENCIA As ExistenciaIni, "
        cmdText += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN 16 ELSE 15 END As TipoTransferencia, "
        cmdText += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN 'SALIDA' ELSE 'ENTRADA' END As TipoTransferencia_DS, "
        cmdText += "movsinvconcentrado.usuarionombre As usuario, "
        cmdText += "movsinvconcentrado.no_referen As NumeroOrden, "
        cmdText += "movsinvconcentrado.precio_vta As Precio "
        cmdText += "FROM movsinvconcentrado "
        ' Both date bounds are inclusive and compared as 'yyyy-MM-dd' text. The result is ordered
        ' by id, so rows come out in table order rather than by date.
        cmdText += "WHERE (movsinvconcentrado.OPERACION = 'EN' OR movsinvconcentrado.OPERACION = 'SA') AND movsinvconcentrado.F_MOVIM >= '" + dtpFechaInicial.Value.ToString("yyyy-MM-dd") + "' AND movsinvconcentrado.F_MOVIM <= '" + dtpFechaFinal.Value.ToString("yyyy-MM-dd") + "' ORDER BY id"

        Console.WriteLine(cmdText)
        Dim s As New SQLCloud.SQLCloud


        ' Each report button opens its own cloud session. A non-empty errorMensaje right after
        ' login stops the handler before any SQL is sent.
        s.StartSQLCloud("cuenta@empresa.example", "<PASSWORD>")
        If Not String.IsNullOrEmpty(s.errorMensaje) Then
            MsgBox("Error en servicio: " + s.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The IF NOT EXISTS clauses make these statements harmless on repeated clicks. Their
        ' results are only written to the console and never checked.
        Console.WriteLine("1-->" + s.SQLExec("CREATE INDEX IF NOT EXISTS movsinvconcentrado_f_movim ON movsinvconcentrado (f_movim )"))
        Console.WriteLine("2-->" + s.SQLExec("CREATE INDEX IF NOT EXISTS movsinvconcentrado_operacion ON movsinvconcentrado (operacion)"))
        Console.WriteLine("3-->" + s.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))
        Console.WriteLine("4-->" + s.SQLExec("CREATE INDEX IF NOT EXISTS reportes_reporte ON reportes (reporte)"))

        Dim tblDatos As DataTable = s.SQLSelectAsDataTable(cmdText)
        Dim tblReporte, tblR
        Console.WriteLine(s.errorMensaje())
        ' When the select returns Nothing, the query text is echoed for diagnosis and no report is
        ' opened or saved.
        If tblDatos Is Nothing Then
            Console.WriteLine(cmdText)
        Else
            ' A saved layout is looked up by its name. When none exists, the report starts from
            ' the default layout of ReportesCLOUD.
            tblReporte = s.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'KARDEX'")
            If tblReporte.Rows.Count > 0 Then
                rp.LoadReportByString(tblReporte.Rows(0).Item("codigo"))
                Console.WriteLine("Reporte existe")

            End If
            ' The data must be loaded and synchronised before DesignReport so the layout sees the
            ' "Datos" source. The layout is saved only after DesignReport returns.
            rp.LoadData(tblDatos, "Datos")
            rp.SincronizaDatos()
            rp.DesignReport()

            ' Existence is queried again to choose between INSERT and UPDATE. Reset clears any
            ' pending statement on s before the new one is built field by field and run by Exec.
            tblR = s.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'KARDEX'")
            s.Reset()
            If tblR.Rows.Count = 0 Then s.CreateInsert("reportes") Else s.CreateUpdate("reportes", "reporte = 'KARDEX'")

            s.AddField("reporte", "KARDEX")
            s.AddField("descripcion", "KARDEX DETALLADO")
            s.AddField("codigo", rp.saveReportAsString())

            Console.WriteLine("Reporte salvado: " + s.Exec())
        End If

    End Sub

    ''' <summary>
    ''' Builds the deposit-flow report from flujoconcentrado under the layout name 'PDV Deposito'.
    ''' Its balance, variance and deposit columns are literal zeros and FormaPago_DS is an empty
    ''' literal, so they exist only to fill the layout.
    ''' </summary>
    Private Sub btnFlujo_Click(sender As Object, e As EventArgs) Handles btnFlujo.Click
        Dim rp As New ReportesCLOUD
        Dim cmdText As String = ""

        cmdText = "SELECT "
        cmdText += "flujoconcentrado.areadenegocio Agencia_ID, "
        cmdText += "flujoconcentrado.flujo FolioDeposito_ID, "
        cmdText += "0 Deposito_ID, "
        cmdText += "flujoconcentrado.fecha Fecha, "
        cmdText += "flujoconcentrado.hora Hora, "
        cmdText += "flujoconcentrado.moneda Moneda_ID, "
        cmdText += "flujoconcentrado.importe Monto, "
        cmdText += "0 Varianza, "
        cmdText += "0 SaldoInicial, "
        cmdText += "0 SaldoFinal, "
        cmdText += "0 SaldoAsignado, "
        cmdText += "0 SaldoPanamericano, "
        cmdText += "flujoconcentrado.estacion Terminal_ID, "
        cmdText += "flujoconcentrado.concepto2 FormaPago_ID, "
        cmdText += "'' FormaPago_DS, "
        cmdText += "flujoconcentrado.usuario Empleado_ID "
        cmdText += "FROM flujoconcentrado "
        ' Inclusive date range on flujoconcentrado.fecha, written as 'yyyy-MM-dd' text.
        cmdText += "WHERE flujoconcentrado.fecha >= '" + dtpFechaInicial.Value.ToString("yyyy-MM-dd") + "' AND flujoconcentrado.fecha <= '" + dtpFechaFinal.Value.ToString("yyyy-MM-dd") + "'"

        Console.WriteLine(cmdText)
        Dim s As New SQLCloud.SQLCloud

        s.StartSQLCloud("cuenta@empresa.example", "<PASSWORD>")
        If Not String.IsNullOrEmpty(s.errorMensaje) Then
            MsgBox("Error en servicio: " + s.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Index on fecha plus areadenegocio, matching the date filter of the query above.
        Console.WriteLine("1-->" + s.SQLExec("CREATE INDEX IF NOT EXISTS [fujoconcentrado_fecha] ON [flujoconcentrado]([fecha]  ASC,[areadenegocio]  ASC)"))
        Console.WriteLine("-->" + s.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))

        Dim tblDatos As DataTable = s.SQLSelectAsDataTable(cmdText)
        Dim tblReporte, tblR
        Console.WriteLine(s.errorMensaje())
        If tblDatos Is Nothing Then
            Console.WriteLine(cmdText)
        Else
            tblReporte = s.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'PDV Deposito'")
            If tblReporte.Rows.Count > 0 Then
                rp.LoadReportByString(tblReporte.Rows(0).Item("codigo"))
                Console.WriteLine("Reporte existe")
            End If
            rp.LoadData(tblDatos, "Datos")
            rp.SincronizaDatos()
            rp.DesignReport()

            tblR = s.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'PDV Deposito'")
            s.Reset()
            If tblR.Rows.Count = 0 Then s.CreateInsert("reportes") Else s.CreateUpdate("reportes", "reporte = 'PDV Deposito'")

            s.AddField("reporte", "PDV Deposito")
            s.AddField("descripcion", "PDV Deposito")
            s.AddField("codigo", rp.saveReportAsString())

            Console.WriteLine("Reporte salvado: " + s.Exec())
        End If
    End Sub

    ''' <summary>
    ''' Before building the transfer report, fills in missing branch names on traspasos. The report
    ''' rows are every transfer header joined with its line items in the date range.
    ''' </summary>
    Private Sub btnTransferecias_Click(sender As Object, e As EventArgs) Handles btnTransferecias.Click
        Dim rp As New ReportesCLOUD
        Dim cmdText As String = ""
        Dim tblDatos As DataTable
        Dim tblReporte, tblR
        Dim tblDispositivosDestino, tblDispositivosOrigen As DataTable

        ' f_emision is compared in 'yyyyMMdd' form, unlike the dashed dates used by the other
        ' cloud reports.
        cmdText = "Select traspasos.*, partidastraspasos.* FROM partidastraspasos INNER JOIN traspasos On traspasos.id = partidastraspasos.idTraspaso WHERE f_emision >= '" + dtpFechaInicial.Value.ToString("yyyyMMdd") + "' AND f_emision <= '" + dtpFechaFinal.Value.ToString("yyyyMMdd") + "'"

        Console.WriteLine(cmdText)
        Dim s As New SQLCloud.SQLCloud

        s.StartSQLCloud("cuenta@empresa.example", "<PASSWORD>")
        If Not String.IsNullOrEmpty(s.errorMensaje) Then
            MsgBox("Error en servicio: " + s.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Only transfers still lacking sucursalOrigenNombre are revisited, so transfers named on
        ' an earlier click are skipped.
        tblReporte = s.SQLSelectAsDataTable("SELECT * FROM traspasos WHERE sucursalOrigenNombre IS NULL ORDER BY id ")
        For Each r As DataRow In tblReporte.Rows
            tblDispositivosOrigen = s.SQLSelectAsDataTable("SELECT * FROM dispositivos WHERE dispositivo = '" & TextoSQL(r("sucursalOrigen")) & "'")
            tblDispositivosDestino = s.SQLSelectAsDataTable("SELECT * FROM dispositivos WHERE dispositivo = '" & TextoSQL(r("sucursal")) & "'")

            If tblDispositivosOrigen.Rows.Count > 0 Then
                ' Both names are written together and only when both devices are found. If one
                ' device is missing, the transfer stays unnamed and is retried on the next click.
                If tblDispositivosDestino.Rows.Count > 0 Then
                    Console.WriteLine("Actualizando-->" + s.SQLExec("UPDATE traspasos SET sucursalOrigenNombre = '" & TextoSQL(tblDispositivosOrigen.Rows(0).Item("nombre")) & "', sucursalDestinoNombre = '" & TextoSQL(tblDispositivosDestino.Rows(0).Item("nombre")) & "' WHERE id = " & r("id")))
                End If

            End If
            ' The loop runs on the form's thread and issues two lookups per transfer, so DoEvents
            ' keeps the window repainting during long runs.
            Application.DoEvents()


        Next

        ' Creates the same flujoconcentrado index as btnFlujo. Only the reportes table is needed
        ' for this report.
        Console.WriteLine("1-->" + s.SQLExec("CREATE INDEX IF NOT EXISTS [fujoconcentrado_fecha] ON [flujoconcentrado]([fecha]  ASC,[areadenegocio]  ASC)"))
        Console.WriteLine("-->" + s.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))

        tblDatos = s.SQLSelectAsDataTable(cmdText)

        Console.WriteLine(s.errorMensaje())
        If tblDatos Is Nothing Then
            Console.WriteLine(cmdText)
        Else
            tblReporte = s.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'TRANSFER'")
            If tblReporte.Rows.Count > 0 Then
                rp.LoadReportByString(tblReporte.Rows(0).Item("codigo"))
                Console.WriteLine("Reporte existe")

            End If
            rp.LoadData(tblDatos, "Datos")
            rp.SincronizaDatos()
            rp.DesignReport()

            tblR = s.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'TRANSFER'")
            s.Reset()
            If tblR.Rows.Count = 0 Then s.CreateInsert("reportes") Else s.CreateUpdate("reportes", "reporte = 'TRANSFER'")

            s.AddField("reporte", "TRANSFER")
            s.AddField("descripcion", "TRANSFER")
            s.AddField("codigo", rp.saveReportAsString())

            Console.WriteLine("Reporte salvado: " + s.Exec())
        End If

    End Sub

    ''' <summary>
    ''' Builds the STATUS report from the grid's current contents instead of a query, so it reflects
    ''' the last analysis shown on screen.
    ''' </summary>
    Private Sub btnStatus_Click(sender As Object, e As EventArgs) Handles btnStatus.Click
        Dim rp As New ReportesCLOUD
        Dim tblR

        Dim dt As New DataTable
        ' Columns added by name only get the DataColumn default type, String, so every grid value
        ' is stored as text.
        For Each c As DataGridViewColumn In Me.dgv.Columns
            dt.Columns.Add(c.Name)
        Next

        For Each r As DataGridViewRow In dgv.Rows
            ' Copies exactly 11 cells, matching the 11 columns created by formateaGrid. A column
            ' added there must also be added here.
            dt.Rows.Add(r.Cells(0).Value, r.Cells(1).Value, r.Cells(2).Value, r.Cells(3).Value, r.Cells(4).Value, r.Cells(5).Value, r.Cells(6).Value, r.Cells(7).Value, r.Cells(8).Value, r.Cells(9).Value, r.Cells(10).Value)
        Next


        Dim s As New SQLCloud.SQLCloud

        s.StartSQLCloud("cuenta@empresa.example", "<PASSWORD>")
        If Not String.IsNullOrEmpty(s.errorMensaje) Then
            MsgBox("Error en servicio: " + s.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Console.WriteLine("-->" + s.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))

        Dim tblReporte As Object = s.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'STATUS'")
        If tblReporte.Rows.Count > 0 Then
            rp.LoadReportByString(tblReporte.Rows(0).Item("codigo"))
            Console.WriteLine("Reporte existe")

        End If
        ' The in-memory table is handed over under the same "Datos" name used by the query-based
        ' reports.
        rp.LoadData(dt, "Datos")
        rp.SincronizaDatos()
        rp.DesignReport()

        tblR = s.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'STATUS'")
        s.Reset()
        If tblR.Rows.Count = 0 Then s.CreateInsert("reportes") Else s.CreateUpdate("reportes", "reporte = 'STATUS'")

        s.AddField("reporte", "STATUS")
        s.AddField("descripcion", "STATUS")
        s.AddField("codigo", rp.saveReportAsString())

        Console.WriteLine("Reporte salvado: " + s.Exec())

    End Sub


    ''' <summary>
    ''' Runs on tr1. Each branch row receives every selected format, and each pair is processed on
    ''' the form's thread.
    ''' </summary>
    Public Sub actualizaProcesos()
        Try
            Dim tblFormatos As DataTable

            ' Adds the columns this code relies on. The results are ignored, so a failure because
            ' a column already exists does not stop the run.
            sql.SQLExec("ALTER TABLE sucursal ADD version INT")
            sql.SQLExec("ALTER TABLE sucursal ADD dispositivo NVARCHAR(40)")

            ' Only these three formats are copied to the branches, taken from the central
            ' formatosdelta table.
            tblFormatos = sql.SQLTable("SELECT * FROM formatosdelta WHERE formato = 'SALVAVENTASAZURE' OR formato = 'SUBEFLUJO' OR formato = 'SUBEKARDEX'", ConnectionString)


            Parallel.For(0, dgv.Rows.Count, _
                        Sub(Index)

                            Console.WriteLine(Index)
                            For Each r As DataRow In tblFormatos.Rows
                                ' Called once per format per row, so a row's final colour, Estado
                                ' and stored version reflect the last format processed for it.
                                dgv.Invoke(Sub() actualizaSucursal(dgv.Rows(Index), r))
                            Next



                        End Sub)


        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Pushes one format row to one branch and records the outcome both in the grid and in
    ''' sucursal.version.
    ''' </summary>
    Public Sub actualizaSucursal(ByVal r As DataGridViewRow, ByVal rFormato As DataRow)
        Dim tbl As DataTable
        Dim cadenaConexion As String

        tbl = sql.SQLTable("SELECT * FROM sucursal WHERE sucursal = '" + TextoSQL(r.Cells("Sucursal").Value.ToString) + "'", ConnectionString)
        ' When the branch has disappeared, the message is shown and the Rows(0) read below then
        ' throws, so the Catch marks the row as Error.
        If tbl.Rows.Count = 0 Then MsgBox("Una sucursal fue eliminada durante el proceso de análisis: " + r.Cells("Sucursal").Value.ToString, MsgBoxStyle.Critical)

        Try
            ' The branch connection string is assembled from the central record. For example, an
            ' ip A and puerto 1433 give "Data Source=TCP:A\SQLEXPRESS,1433".
            cadenaConexion = "Data Source=TCP:" & tbl.Rows(0).Item("ip") & "\SQLEXPRESS," & tbl.Rows(0).Item("puerto") & "; Initial Catalog = " & tbl.Rows(0).Item("basedatos") & "; Persist Security Info=True; User ID=" & tbl.Rows(0).Item("usuariodb") & ";Password=" & tbl.Rows(0).Item("passworddb") & ""

            Dim res As String

            res = procesaProceso(rFormato, cadenaConexion, r.Cells("Sucursal").Value.ToString)
            ' procesaProceso returns the Exec result, and only the exact text "Ok." counts as
            ' success. A success stamps the current version, so the branch leaves the pending
            ' list.
            If res = "Ok." Then
                sql.SQLExec("UPDATE sucursal SET version = " & version.ToString & " WHERE sucursal = '" & TextoSQL(r.Cells("Sucursal").Value.ToString) & "'")
                For Each c As DataGridViewCell In r.Cells
                    c.Style.BackColor = Color.LightGreen
                Next
                r.Cells("Estado").Value = "Ok."
            Else
                ' A failure resets version to 0, which keeps the branch listed by
                ' iniciaGridActualizacion while version is not 0.
                sql.SQLExec("UPDATE sucursal SET version = 0 WHERE sucursal = '" & TextoSQL(r.Cells("Sucursal").Value.ToString) & "'")


                For Each c As DataGridViewCell In r.Cells
                    c.Style.BackColor = Color.Red
                Next
                r.Cells("Estado").Value = "Error"
                r.Cells("Observaciones").Value = res
            End If

        Catch ex As Exception
            For Each c As DataGridViewCell In r.Cells
                c.Style.BackColor = Color.Red
            Next
            Dim sEx As String = ex.ToString
            ' When the exception text contains this code, a short communication message replaces
            ' the full stack trace in Observaciones. The console still gets the full text.
            If sEx.IndexOf("0x80131904") >= 0 Then sEx = "Problema de comunicación"


            r.Cells("Observaciones").Value = sEx
            r.Cells("Estado").Value = "Error"
            Console.WriteLine(ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Builds the detailed sales report from cloud sale headers joined to their line items on rfc
    ''' and guid, with amounts rounded to 4 decimals, under the layout name VENTASDETALLADO.
    ''' </summary>
    Private Sub btnVentas_Click(sender As Object, e As EventArgs) Handles btnVentas.Click
        Dim rp As New ReportesCLOUD
        Dim cmdText As String = ""


        ' Both sides of the join and the inclusive fechaEmision range are in the WHERE clause,
        ' written as 'yyyy-MM-dd' text.
        cmdText = "SELECT a.rfc, a.guid, a.dispositivo, a.venta, a.cliente, a.email, a.vendedor, a.fechaEmision, a.vencimiento, a.horaEmision, round(a.tipoDeCambio,4) As 'tipoDeCambio', a.serieDocumento,  a.folio, a.estacion, a.usuario," &
            " a.usufecha, a.usuhora, round(a.total,4) As 'total', a.formaDePago, a.latitud, a.longitud , a.nombreDispositivo, a.sucursal, a.cancelado, a.areadenegocio, round(a.importe, 4) As 'importe'," &
            " round( a.impuesto, 4 ) As 'impuesto', a.estado, a.tipo_doc, a.formaPago1, a.formaPago2, a.formaPago3, round(a.Pago1,4) As 'Pago1', round( a.Pago2, 4 ) As 'Pago2', round( a.Pago3, 4 ) As 'Pago3', b.id," &
            " b.sku, b.idpartida, b.descripcion, round(b.precio, 4) As 'precio', round( b.cantidad, 4 ) As 'cantidad', b.fecha, b.hora, b.unidad, round(b.descuento, 4) As 'descuento'," &
            " round( b.costoPromedio, 4 ) As 'costoPromedio', round( b.costoUltimo, 4) As 'costoUltimo', b.sku2, b.descripcion2, round(b.cantidad2, 4 ) As 'cantidad2', b.cuentaPredial ," &
            " round(b.iva, 4) As 'iva', round(b.ieps,4) As 'ieps', round( b.impuesto, 4 ) As 'impuesto', round( b.impuesto_ds, 4 ) As 'impuesto_ds', round( b.bonificacion, 4 ) As 'bonificacion'," &
            " round(b.vdescuento,4) As 'vdescuento', round( b.porcentajeImpuesto, 4 ) As porcentajeImpuesto, round( b.preciobase, 4 ) As 'preciobase', b.nombreImpuesto, round( b.iepslitro, 4 ) As 'iepslitro'" &
            " FROM ventasacumuladas As a, partidasacumuladas As b WHERE a.rfc = b.rfc And a.guid = b.guid And a.fechaEmision >= '" + dtpFechaInicial.Value.ToString("yyyy-MM-dd") + "' And a.fechaEmision <= '" + dtpFechaFinal.Value.ToString("yyyy-MM-dd") + "'"

        Console.WriteLine(cmdText)
        Dim s As New SQLCloud.SQLCloud

        s.StartSQLCloud("cuenta@empresa.example", "<PASSWORD>")
        If Not String.IsNullOrEmpty(s.errorMensaje) Then
            MsgBox("Error en servicio: " + s.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Console.WriteLine("-->" + s.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))
        ' The result of this statement is only printed, so the flow continues whatever it returns.
        Console.WriteLine("-->" + s.SQLExec("CREATE INDEX IF NOT EXISTS reportes_reporte (reporte)"))

        Dim tblDatos As DataTable = s.SQLSelectAsDataTable(cmdText)
        Dim tblReporte, tblR
        Console.WriteLine(s.errorMensaje())
        If tblDatos Is Nothing Then
            Console.WriteLine(cmdText)
        Else
            tblReporte = s.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'VENTASDETALLADO'")
            If tblReporte.Rows.Count > 0 Then
                rp.LoadReportByString(tblReporte.Rows(0).Item("codigo"))
                Console.WriteLine("Reporte existe")
            End If

            rp.LoadData(tblDatos, "Datos")
            rp.SincronizaDatos()
            rp.DesignReport()

            tblR = s.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'VENTASDETALLADO'")
            s.Reset()
            If tblR.Rows.Count = 0 Then s.CreateInsert("reportes") Else s.CreateUpdate("reportes", "reporte = 'VENTASDETALLADO'")

            s.AddField("reporte", "VENTASDETALLADO")
            s.AddField("descripcion", "VENTAS DETALLADO")
            s.AddField("codigo", rp.saveReportAsString())

            Console.WriteLine("Reporte salvado: " + s.Exec())
        End If

    End Sub

    ''' <summary>
    ''' Compares one branch's local sales with what the cloud holds for that branch's device over
    ''' the chosen range, and writes the figures, colour and Estado into the row. Every exit path
    ''' leaves a message in Observaciones, except a clean finish.
    ''' </summary>
    Public Sub analizaSucursal(ByVal r As DataGridViewRow)
        Dim tbl As DataTable
        Dim cmdText As String
        Dim cadenaConexion As String

        tbl = sql.SQLTable("SELECT * FROM sucursal WHERE sucursal = '" + TextoSQL(r.Cells("Sucursal").Value.ToString) + "'", ConnectionString)
        cmdText = ""
        ' When the branch has disappeared, the message is shown and the Rows(0) read below then
        ' throws into the Catch.
        If tbl.Rows.Count = 0 Then MsgBox("Una sucursal fue eliminada durante el proceso de análisis: " + r.Cells("Sucursal").Value.ToString, MsgBoxStyle.Critical)

        Try
            Dim tblSucursal
            Dim usuarioCloud, passwordCloud As String

            Dim sucursalSQL As New SQLCloud.SQLServerTools()
            ' A separate SQLServerTools object points at the branch database, so the shared
            ' central connection in sql is left untouched.
            cadenaConexion = "Data Source=TCP:" & tbl.Rows(0).Item("ip") & "\SQLEXPRESS," & tbl.Rows(0).Item("puerto") & "; Initial Catalog = " & tbl.Rows(0).Item("basedatos") & "; Persist Security Info=True; User ID=" & tbl.Rows(0).Item("usuariodb") & ";Password=" & tbl.Rows(0).Item("passworddb") & ""
            sucursalSQL.SetConnection(cadenaConexion)
            cmdText = "SELECT * FROM cfd_datos"
            tblSucursal = sucursalSQL.SQLTable(cmdText, sucursalSQL.ConnectionString)
            ' An empty cfd_datos means the branch has no device id to match in the cloud, so the
            ' row keeps its previous colour and Estado.
            If tblSucursal.Rows.Count = 0 Then
                r.Cells("Observaciones").Value = "Esta sucursal no esta configurada para el uso de la nube"
                Exit Sub
            End If

            usuarioCloud = "cuenta@empresa.example"
            passwordCloud = "<PASSWORD>"
            Dim sqlNube As New SQLCloud.SQLCloud()
            sqlNube.StartSQLCloud(usuarioCloud, passwordCloud)
            ' Login failure is shown in orange as a warning, distinct from the brown of a failed
            ' sales query and the red of an exception.
            If Not String.IsNullOrEmpty(sqlNube.errorMensaje) Then

                For Each c As DataGridViewCell In r.Cells
                    c.Style.BackColor = Color.Orange
                Next
                r.Cells("Estado").Value = "Advertencia"
                r.Cells("Observaciones").Value = "Error en datos de la nube: " & sqlNube.errorMensaje
                Exit Sub
            End If

            ' The cloud side counts tickets and sums total for the branch's device id within the
            ' inclusive 'yyyy-MM-dd' range.
            Dim tblVentasCloud As DataTable = sqlNube.SQLSelectAsDataTable("SELECT COUNT(*) AS numeroTickets, SUM( total ) As 'VentasDia' FROM ventasacumuladas WHERE dispositivo = '" & TextoSQL(tblSucursal.Rows(0).Item("iddispositivo")) & "' AND fechaEmision >= '" & dtpFechaInicial.Value.ToString("yyyy-MM-dd") & "' AND fechaEmision <= '" & dtpFechaFinal.Value.ToString("yyyy-MM-dd") & "'")
            If Not String.IsNullOrEmpty(sqlNube.errorMensaje) Then

                For Each c As DataGridViewCell In r.Cells
                    c.Style.BackColor = Color.Brown
                Next
                r.Cells("Observaciones").Value = "Error al calcular venta: " & sqlNube.errorMensaje
                r.Cells("Estado").Value = "Error"
                Exit Sub
            End If

            Dim ventasNube As Decimal


            ventasNube = 0
            ' SUM over no rows gives NULL, so a device with no cloud sales in the range shows 0.
            If Not IsDBNull(tblVentasCloud.Rows(0).Item("VentasDia")) Then ventasNube = tblVentasCloud.Rows(0).Item("VentasDia")
            r.Cells("VentasNube").Value = ventasNube

            ' The local total converts each sale to the exchange rate before summing, and only
            ' counts sales with estado 'CO', tipo_doc 'REM' and a non-zero ticket. Local dates use
            ' the 'yyyyMMdd' format.
            cmdText = "SELECT COUNT(*) AS numeroTickets, SUM( (ventas.importe + ventas.impuesto + ventas.iespecial) * ventas.tipo_cam ) AS 'TOTAL' FROM ventas WHERE ventas.estado = 'CO' AND ventas.tipo_doc = 'REM' AND ventas.ticket <> 0 AND ventas.f_emision >= '" + dtpFechaInicial.Value.ToString("yyyyMMdd") + "' AND ventas.f_emision <= '" + dtpFechaFinal.Value.ToString("yyyyMMdd") + "'"

            Dim tblVentas As DataTable = sucursalSQL.SQLTable(cmdText, sucursalSQL.ConnectionString)
            Dim ventasLocal As Decimal


            ventasLocal = 0


            ' The same NULL-to-zero rule applies to the local sum.
            If Not IsDBNull(tblVentas.Rows(0).Item("Total")) Then ventasLocal = tblVentas.Rows(0).Item("Total")

            Dim globalF As New SQLCloud.GlobalFunctions
            r.Cells("rango").Value = dtpFechaInicial.Value.ToString("yyyy-MM-dd") + " " + dtpFechaFinal.Value.ToString("yyyy-MM-dd")
            r.Cells("fechaAnalisis").Value = Now.ToString("yyyy-MM-dd HH:mm:ss")
            r.Cells("VentasLocal").Value = ventasLocal
            ' Displayed as cloud count, a dash, then local count, for example "120-118".
            r.Cells("numeroTickets").Value = tblVentasCloud.Rows(0).Item("numeroTickets") & "-" & globalF.Val2(tblVentas.Rows(0).Item("numeroTickets"))

            ' Cyan marks a finished comparison. It remains visible only when the device lookup
            ' below fails, because the threshold check otherwise recolours the row.
            For Each c As DataGridViewCell In r.Cells
                c.Style.BackColor = Color.Cyan
            Next
            Dim dif As Decimal = 0
            ' The difference is relative to the local total. For example, local 1000 and cloud 850
            ' give 0.15, shown as 15 % by the "p" format. With no local sales the difference is 0
            ' whatever the cloud reports.
            If ventasLocal > 0 Then
                Dim d As Decimal

                d = ventasLocal - ventasNube
                dif = d / ventasLocal
                r.Cells("Diferencia").Value = dif
            Else
                r.Cells("Diferencia").Value = 0
            End If
            ' Reads the device's last connection from the cloud account. A result other than "Ok."
            ' leaves the row cyan with the error text.
            Dim d1 As New SQLCloud.dispositivo(sqlNube.getAccount(), tblSucursal.Rows(0).Item("iddispositivo"))
            d1.obtenerdispositivo()
            If d1.mensaje <> "Ok." Then
                r.Cells("Observaciones").Value = "Error al obtener la ultima conexión: " & d1.mensaje
                Exit Sub
            End If
            r.Cells("fecha").Value = d1.ultimaconexion

            ' Absolute value, so cloud sales exceeding local ones also trigger the warning. Local
            ' 1000 and cloud 1100 give -0.1, which turns yellow, while cloud 950 gives 0.05, which
            ' is green.
            If Math.Abs(dif) >= 0.1 Then
                For Each c As DataGridViewCell In r.Cells
                    c.Style.BackColor = Color.Yellow
                Next
                r.Cells("Estado").Value = "Diferencia en ventas alta"
            Else
                For Each c As DataGridViewCell In r.Cells
                    c.Style.BackColor = Color.LightGreen
                Next
                r.Cells("Estado").Value = "Ok."
            End If

        Catch ex As Exception
            For Each c As DataGridViewCell In r.Cells
                c.Style.BackColor = Color.Red
            Next
            Dim sEx As String = ex.ToString
            ' Same message substitution as in actualizaSucursal.
            If sEx.IndexOf("0x80131904") >= 0 Then sEx = "Problema de comunicación"


            r.Cells("Observaciones").Value = sEx
            r.Cells("Estado").Value = "Error"
            Console.WriteLine(ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds the grid with only the branches whose version is not current, ready for
    ''' actualizaProcesos.
    ''' </summary>
    Public Sub iniciaGridActualizacion()
        Dim tbl

        ' Columns must be cleared because formateaGrid adds them again. Without this, a second
        ' click would duplicate every column.
        dgv.Columns.Clear()
        dgv.Rows.Clear()
        formateaGrid()

        ' NULL must be tested separately because comparing NULL with <> never matches, so
        ' never-stamped branches would be left out.
        tbl = sql.SQLTable("SELECT * FROM sucursal WHERE version IS NULL OR version <> " & version.ToString, ConnectionString)

        For Each r As DataRow In tbl.Rows
            ' Placeholder values that fill the row until analysis or update results overwrite
            ' them.
            AddRow(r("sucursal"), dtpFechaInicial.Value.ToString("yyyy-MM-dd") & " " & dtpFechaFinal.Value.ToString("yyyy-MM-dd"), Now.ToString("yyyy-MM-dd HH:mm:ss"), "", r("descrip"), 0, 0, 0, 0, "Pendiente", "")
        Next

    End Sub

    ''' <summary>
    ''' Initial load of every branch. It does not clear the grid, so it is meant for the first build
    ''' in Main.
    ''' </summary>
    Public Sub iniciaGrid()
        Dim tbl

        formateaGrid()

        tbl = sql.SQLTable("SELECT * FROM sucursal", ConnectionString)

        For Each r As DataRow In tbl.Rows
            AddRow(r("sucursal"), dtpFechaInicial.Value.ToString("yyyy-MM-dd") & " " & dtpFechaFinal.Value.ToString("yyyy-MM-dd"), Now.ToString("yyyy-MM-dd HH:mm:ss"), "", r("descrip"), 0, 0, 0, 0, "Pendiente", "")
        Next

    End Sub


    ''' <summary>
    ''' Applies one format row to a branch database and returns the Exec result, or "Error:" plus
    ''' the exception text. The caller treats any result other than "Ok." as failure.
    ''' </summary>
    Public Function procesaProceso(ByVal r As DataRow, ByVal ConnectionString As String, ByVal Sucursal As String) As String
        Dim cmdText As String
        Try
            Dim tblTemp

            Dim sqlSucursal As New SQLCloud.SQLServerTools()
            Dim tblSucursal
            sqlSucursal.SetConnection(ConnectionString)


            ' Clears statusazure on every movsinv row of the branch before the format is
            ' installed.
            cmdText = "UPDATE movsinv SET statusazure = NULL"
            Console.WriteLine(sqlSucursal.SQLExec(cmdText))

            ' Copies the branch's device id into the central sucursal.dispositivo, using the
            ' central sql connection and not the branch one.
            tblSucursal = sqlSucursal.SQLTable("SELECT * FROM cfd_datos", sqlSucursal.ConnectionString())
            If tblSucursal.Rows.Count > 0 Then
                sql.SQLExec("UPDATE sucursal SET dispositivo = '" & TextoSQL(tblSucursal.Rows(0).Item("iddispositivo")) & "' WHERE sucursal = '" & TextoSQL(Sucursal) & "'")
            End If

            ' ConnectionString here is the parameter, which shadows the class field, so the lookup
            ' runs against the branch's formatosdelta table.
            tblTemp = sqlSucursal.SQLTable("SELECT * FROM formatosdelta WHERE formato = '" & TextoSQL(r("formato")) & "'", ConnectionString)
            sqlSucursal.Reset()
            ' Reset comes first so the insert or update is built from a clean state. The WHERE
            ' clause for an update matches the format name.
            If tblTemp.Rows.Count = 0 Then sqlSucursal.CreateInsert("formatosdelta") Else sqlSucursal.CreateUpdate("formatosdelta", "formato = '" & TextoSQL(r("formato")) & "'")

            ' Values are copied from the central row, except grupo, usuario and the audit time,
            ' which are set here.
            sqlSucursal.AddField("codigo", r("codigo"))
            sqlSucursal.AddField("descrip", r("descrip"))
            sqlSucursal.AddField("formato", r("formato"))
            sqlSucursal.AddField("grupo", "")
            sqlSucursal.AddField("catalogo", r("catalogo"))
            sqlSucursal.AddField("referencias", r("referencias"))
            sqlSucursal.AddField("tipo", r("tipo"))
            sqlSucursal.AddField("usuario", "OPERADOR")
            sqlSucursal.AddField("usufecha", Now)
            sqlSucursal.AddField("usuhora", Now.ToString("HH:mm:ss"))

            sqlSucursal.CreateQuery()

            ' The statement is prepared by CreateQuery and then run. Exec's text becomes the
            ' caller's success test.
            Return sqlSucursal.Exec()

        Catch ex As Exception

            ' The "Error:" prefix makes sure a thrown exception can never match the "Ok." success
            ' text.
            Return "Error:" + ex.ToString()
        End Try

    End Function


    ''' <summary>
    ''' Defines the 11 grid columns in the order AddRow and btnStatus rely on. Column names are the
    ''' keys used by the analysis and update code.
    ''' </summary>
    Public Sub formateaGrid()
        Dim pos As Integer

        pos = dgv.Columns.Add("Sucursal", "Sucursal")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        pos = dgv.Columns.Add("rango", "Rango de fechas")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        pos = dgv.Columns.Add("fechaAnalisis", "Fecha de analísis")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        pos = dgv.Columns.Add("fecha", "Ultima fecha conexión")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        pos = dgv.Columns.Add("nombre", "Nombre de la sucursal")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        pos = dgv.Columns.Add("ventasNube", "VentasNube")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        ' "c" shows both sales columns in the current culture's currency format.
        dgv.Columns(pos).DefaultCellStyle.Format = "c"

        pos = dgv.Columns.Add("VentasLocal", "VentasLocal")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        dgv.Columns(pos).DefaultCellStyle.Format = "c"

        pos = dgv.Columns.Add("Diferencia", "Diferencia")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        ' "p" multiplies by 100 for display, so a stored 0.15 appears as a percentage of 15.
        dgv.Columns(pos).DefaultCellStyle.Format = "p"

        pos = dgv.Columns.Add("numeroTickets", "Número Tickets Nube-Local")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells


        pos = dgv.Columns.Add("Estado", "Estado")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        pos = dgv.Columns.Add("Observaciones", "Observaciones")
        dgv.Columns(pos).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells


        ' Full-row selection lets the double-click handler read SelectedRows(0) for the branch
        ' under the cursor.
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
    End Sub
    ''' <summary>
    ''' The arguments are passed positionally to dgv.Rows.Add, so their order must stay aligned with
    ''' the column order in formateaGrid.
    ''' </summary>
    Public Sub AddRow(ByVal sucursal As String, _
                      ByVal rango As String, _
                      ByVal fecha As String, _
                      ByVal fechaConexion As String, _
                      ByVal nombre As String, _
                      ByVal ventasNube As Decimal, _
                      ByVal ventasLocal As Decimal, _
                      ByVal Diferencia As Decimal, _
                      ByVal numeroTickets As String, _
                      ByVal Estado As String, _
                      ByVal Observaciones As String
                   )


        dgv.Rows.Add(sucursal, _
                     rango, _
                     fecha, _
                     fechaConexion, _
                     nombre, _
                     ventasNube, _
                     ventasLocal, _
                     Diferencia, _
                     numeroTickets, _
                     Estado, _
                     Observaciones)

    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal, for example Sur'A
    ''' becomes Sur''A. Convert.ToString turns Nothing or DBNull into an empty string.
    ''' </summary>
    Private Function TextoSQL(ByVal valor As Object) As String
        Return Convert.ToString(valor).Replace("'", "''")
    End Function

End Class
