' Runs a window that lists branches from a central SQL Server table in the grid `dgv`. It compares
' each branch's local sales with the sales stored in a SQLCloud account, copies format rows and
' fingerprint users between databases, and builds several cloud reports whose layouts are saved
' back to a `reportes` table. The field `sql` and `ConnectionString` reach the central database.
' Each branch's own connection string is rebuilt from its `sucursal` row. `formateaGrid` defines
' the columns that every other method reads by name or position, so it must run before `AddRow` or
' any analysis. Background threads reach the grid through `dgv.Invoke`, so each branch's work runs
' on the form's thread.
Imports SQLCloud

''' <summary>
''' Holds the central connection, the two worker threads and the target format version shared by the
''' grid-filling, analysis and update routines below.
''' </summary>
Public Class MainClass

    ''' <summary>
    ''' One shared central-database helper. Its insert/update builder state (Reset, CreateInsert,
    ''' AddField, Exec) belongs to whichever routine is building, so two builds must not interleave
    ''' on it.
    ''' </summary>
    Public sql As New SQLServerTools
    ''' <summary>
    ''' Passed to SetConnection in Main and as the second argument of every central SQLTable call;
    ''' procesaProceso has a parameter of the same name that hides it.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Thread running cloudOperations, kept so the cancel button can reach it; each refresh click
    ''' replaces it with a new thread.
    ''' </summary>
    Public tr As Threading.Thread
    ''' <summary>
    ''' Thread running actualizaProcesos; nothing in this class stops it once started.
    ''' </summary>
    Public tr1 As Threading.Thread
    Public AppPath As String
    ''' <summary>
    ''' Value written to sucursal.version2 when a branch's format update succeeds.
    ''' iniciaGridActualizacion lists branches whose version2 differs from it. With 3 here, a branch
    ''' at 3 is left out, while one at 0, 1 or NULL is listed as pending.
    ''' </summary>
    Public version As Integer = 3
    ''' <summary>
    ''' Startup sequence: build the controls, point the central helper at ConnectionString, fill the
    ''' grid, then show the window. A failure while filling the grid is only logged, and the window
    ''' still opens with whatever rows were added.
    ''' </summary>
    Sub Main()
        InitializeComponent()
        sql.SetConnection(ConnectionString)
        Try

            sql.SetConnection(ConnectionString)
            ' Must follow SetConnection because iniciaGrid reads the sucursal table through the
            ' shared helper.
            iniciaGrid()

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
        Show()
    End Sub
    ''' <summary>
    ''' Body of thread tr: analyses every grid row against the dates currently set in the two date
    ''' pickers.
    ''' </summary>
    Public Sub cloudOperations()
        Try
            ' Each branch row is analysed independently, on the form's thread (the grid is drawn by
            ' a library that is not thread-safe). Parallel.For returns only after every
            ' iteration ends, so the message appears once all branches are done; an exception in
            ' any iteration surfaces as an AggregateException and is only logged.
            Parallel.For(0, dgv.Rows.Count, (Sub(Index)
                                                 ' Logs each row index as its iteration starts; with
                                                 ' rows run in parallel the indexes can print out of
                                                 ' order.
                                                 Console.WriteLine(Index)
                                                 dgv.Invoke(Sub() analizaSucursal(dgv.Rows(Index)))
                                             End Sub))
            ' Raised from the worker thread after the loop, so the box appears even if some rows
            ' ended in the error state.
            MsgBox("Proceso terminado...", MsgBoxStyle.Exclamation)
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Analysis runs off the form's thread so the window stays responsive; a second click starts
    ''' another thread and tr then points to the newer one.
    ''' </summary>
    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        tr = New Threading.Thread(AddressOf cloudOperations)
        tr.Start()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        If tr IsNot Nothing Then
            ' Aborts the most recently started analysis thread; with no earlier refresh click tr
            ' is Nothing and the click does nothing.
            tr.Abort()
        End If
    End Sub

    ''' <summary>
    ''' The grid is rebuilt with only the pending branches before the thread starts, because
    ''' actualizaProcesos walks dgv.Rows and must see that list, not the full one.
    ''' </summary>
    Private Sub btnProcesos_Click(sender As Object, e As EventArgs) Handles btnProcesos.Click
        iniciaGridActualizacion()
        tr1 = New Threading.Thread(AddressOf actualizaProcesos)
        tr1.Start()
    End Sub

    ''' <summary>
    ''' Re-analyses just the selected branch synchronously on the form's thread, writing results
    ''' into that same row; the window title shows which branch is in progress.
    ''' </summary>
    Private Sub dgv_DoubleClick(sender As Object, e As EventArgs) Handles dgv.DoubleClick
        If dgv.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        Text = "Analizando: " & dgv.SelectedRows(0).Cells("Sucursal").Value.ToString
        analizaSucursal(dgv.SelectedRows(0))
        MsgBox("Proceso de analisis terminado...", MsgBoxStyle.Exclamation)
    End Sub


    ''' <summary>
    ''' Inventory movement report: reads movsinvconcentrado from the cloud account for the chosen
    ''' dates, shows it with the stored KARDEX layout, then saves that layout back.
    ''' </summary>
    Private Sub btnKardex_Click(sender As Object, e As EventArgs) Handles btnKardex.Click
        Dim reporte As New ReportesCLOUD
        Dim sql As String = ""
        sql = "SELECT "
        sql += "movsinvconcentrado.areadenegocio As Agencia_ID,"
        sql += "movsinvconcentrado.ARTICULO As Producto_ID, "
        sql += "movsinvconcentrado.tipo_movim As MotivoMovimiento_ID, "
        sql += "movsinvconcentrado.tipodescripcion As MotivoMovimiento_DS, "
        ' Every movement type column is driven by OPERACION: rows with 'SA' are labelled as exits,
        ' and every other row, which the WHERE limits to 'EN', is labelled as an entry.
        sql += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN '90020' ELSE '90021' END As TipoMovimiento_ID, "
        sql += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN 'SALIDAS DE INVENTARIO' ELSE 'ENTRADAS DE INVENTARIO' END As TipoMovimiento_DS, "
        sql += "movsinvconcentrado.F_MOVIM As Fecha, "
        ' Exits are made negative so sums net out. A 'SA' row with CANTIDAD 5 gives Cantidad -5,
        ' and with PRECIO_VTA 10 the next column gives Monto -50; an 'EN' row of 5 gives +5 and
        ' +50.
        sql += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN (movsinvconcentrado.CANTIDAD * -1) ELSE movsinvconcentrado.CANTIDAD END As Cantidad, "
        sql += "movsinvconcentrado.PRECIO_VTA * CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN (movsinvconcentrado.CANTIDAD * -1) ELSE movsinvconcentrado.CANTIDAD END As Monto, "
        sql += "movsinvconcentrado.EXISTENCIA As ExistenciaIni, "
        sql += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN 16 ELSE 15 END As TipoTransferencia, "
        sql += "CASE WHEN movsinvconcentrado.OPERACION = 'SA' THEN 'SALIDA' ELSE 'ENTRADA' END As TipoTransferencia_DS, "
        sql += "movsinvconcentrado.usuarionombre As usuario, "
        sql += "movsinvconcentrado.no_referen As NumeroOrden, "
        sql += "movsinvconcentrado.precio_vta As Precio "
        sql += "FROM movsinvconcentrado "

        ' Both date bounds are inclusive and compared as yyyy-MM-dd text, so F_MOVIM must be
        ' stored in that form for the range to select correctly.
        sql += "WHERE (movsinvconcentrado.OPERACION = 'EN' OR movsinvconcentrado.OPERACION = 'SA') AND movsinvconcentrado.F_MOVIM >= '" & dtpFechaInicial.Value.ToString("yyyy-MM-dd") & "' AND movsinvconcentrado.F_MOVIM <= '" & dtpFechaFinal.Value.ToString("yyyy-MM-dd") & "' ORDER BY id"
        Console.WriteLine(sql)
        Dim sc As New SQLCloud.SQLCloud
        ' Each report opens its own cloud session; a non-empty errorMensaje right after starting
        ' is treated as failure and nothing is queried.
        sc.StartSQLCloud("cuenta@empresa.example", "<password>")
        If Not String.IsNullOrEmpty(sc.errorMensaje) Then
            MsgBox("Error en servicio: " & sc.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub

        End If
        ' Indexes and the reportes table are created with IF NOT EXISTS, so repeating this on
        ' every run is harmless; their results are only logged.
        Console.WriteLine("1-->" & sc.SQLExec("CREATE INDEX IF NOT EXISTS movsinvconcentrado_f_movim ON movsinvconcentrado (f_movim )"))
        Console.WriteLine("2-->" & sc.SQLExec("CREATE INDEX IF NOT EXISTS movsinvconcentrado_operacion ON movsinvconcentrado (operacion)"))
        Console.WriteLine("3-->" & sc.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))
        Console.WriteLine("4-->" & sc.SQLExec("CREATE INDEX IF NOT EXISTS reportes_reporte ON reportes (reporte)"))
        ' A Nothing result is how this routine detects a failed query: the statement is logged
        ' again and no report is shown or saved.
        Dim tblDatos As Object = sc.SQLSelectAsDataTable(sql)
        Console.WriteLine(sc.errorMensaje)
        If tblDatos Is Nothing Then
            Console.WriteLine(sql)
            Exit Sub
        End If
        ' A saved layout is looked up by the fixed key 'KARDEX'; when a row exists its codigo text
        ' is loaded before the data, otherwise no stored layout is applied.
        Dim report As Object = sc.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'KARDEX'")
        If report.Rows.Count > 0 Then
            reporte.LoadReportByString(report.Rows(0)("codigo"))
            Console.WriteLine("Reporte existe")
        End If

        ' The data is registered under the name "Datos", the name the stored layouts refer to, so
        ' it must stay the same across all reports.
        reporte.LoadData(tblDatos, "Datos")
        reporte.SincronizaDatos()
        reporte.ShowReport()

        ' The saved copy is re-read to choose between insert and update, so exactly one row per
        ' key is kept. Reset clears any earlier builder state before CreateInsert or CreateUpdate.
        Dim reportsaved As Object = sc.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'KARDEX'")
        sc.Reset()
        If reportsaved.Rows.Count = 0 Then
            sc.CreateInsert("reportes")
        Else
            sc.CreateUpdate("reportes", "reporte = 'KARDEX'")
        End If

        sc.AddField("reporte", "KARDEX")
        sc.AddField("descripcion", "KARDEX DETALLADO")
        ' Serialises the layout as it stands now, including any changes made while the report was
        ' open, and stores it under the same key.
        sc.AddField("codigo", reporte.saveReportAsString)

        Console.WriteLine("Reporte salvado: " & sc.Exec())
    End Sub

    ''' <summary>
    ''' Deposit report over flujoconcentrado. Columns that table does not supply are filled with
    ''' literal zeros or an empty FormaPago_DS so the result has the column set the 'PDV Deposito'
    ''' layout uses.
    ''' </summary>
    Private Sub btnFlujo_Click(sender As Object, e As EventArgs) Handles btnFlujo.Click
        Dim reporte As New ReportesCLOUD
        Dim sql As String = ""
        sql = "SELECT "
        sql += "flujoconcentrado.areadenegocio Agencia_ID, "
        sql += "flujoconcentrado.flujo FolioDeposito_ID, "
        sql += "0 Deposito_ID, "
        sql += "flujoconcentrado.fecha Fecha, "
        sql += "flujoconcentrado.hora Hora, "
        sql += "flujoconcentrado.moneda Moneda_ID, "
        sql += "flujoconcentrado.importe Monto, "
        sql += "0 Varianza, "
        sql += "0 SaldoInicial, "
        sql += "0 SaldoFinal, "
        sql += "0 SaldoAsignado, "
        sql += "0 SaldoPanamericano, "
        sql += "flujoconcentrado.estacion Terminal_ID, "
        sql += "flujoconcentrado.concepto2 FormaPago_ID, "
        sql += "'' FormaPago_DS, "
        sql += "flujoconcentrado.usuario Empleado_ID "
        sql += "FROM flujoconcentrado "
        ' Inclusive date range on fecha, again compared as yyyy-MM-dd text.
        sql += "WHERE flujoconcentrado.fecha >= '" & dtpFechaInicial.Value.ToString("yyyy-MM-dd") & "' AND flujoconcentrado.fecha <= '" & dtpFechaFinal.Value.ToString("yyyy-MM-dd") & "'"
        Console.WriteLine(sql)
        Dim sc As New SQLCloud.SQLCloud
        sc.StartSQLCloud("cuenta@empresa.example", "<password>")
        If Not String.IsNullOrEmpty(sc.errorMensaje) Then
            MsgBox("Error en servicio: " & sc.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Composite index on fecha then areadenegocio, matching the date filter above; the index
        ' name is used exactly as written, so keep it if the statement is edited.
        Console.WriteLine("1-->" & sc.SQLExec("CREATE INDEX IF NOT EXISTS [fujoconcentrado_fecha] ON [flujoconcentrado]([fecha]  ASC,[areadenegocio]  ASC)"))
        Console.WriteLine("-->" & sc.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))

        Dim tblDatos As Object = sc.SQLSelectAsDataTable(sql)
        Console.WriteLine(sc.errorMensaje)
        If tblDatos Is Nothing Then
            Console.WriteLine(sql)
            Exit Sub
        End If
        Dim report As Object = sc.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'PDV Deposito'")
        If report.Rows.Count > 0 Then
            reporte.LoadReportByString(report.Rows(0)("codigo"))
            Console.WriteLine("Reporte existe")
        End If

        reporte.LoadData(tblDatos, "Datos")
        reporte.SincronizaDatos()
        reporte.ShowReport()

        Dim reportsaved As Object = sc.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'PDV Deposito'")
        sc.Reset()
        If reportsaved.Rows.Count = 0 Then
            sc.CreateInsert("reportes")
        Else
            sc.CreateUpdate("reportes", "reporte = 'PDV Deposito'")
        End If

        sc.AddField("reporte", "PDV Deposito")
        sc.AddField("descripcion", "PDV Deposito")
        sc.AddField("codigo", reporte.saveReportAsString)

        Console.WriteLine("Reporte salvado: " & sc.Exec())
    End Sub

    ''' <summary>
    ''' Transfer report: first fills in missing origin and destination branch names on traspasos,
    ''' then reports transfer headers joined with their lines.
    ''' </summary>
    Private Sub btnTransferecias_Click(sender As Object, e As EventArgs) Handles btnTransferecias.Click
        Dim reporte As New ReportesCLOUD
        Dim sql As String = ""
        ' f_emision is compared in compact yyyyMMdd form here, unlike the hyphenated dates the
        ' other reports use, so the two formats must not be swapped.
        sql = "Select traspasos.*, partidastraspasos.* FROM partidastraspasos INNER JOIN traspasos On traspasos.id = partidastraspasos.idTraspaso WHERE f_emision >= '" & dtpFechaInicial.Value.ToString("yyyyMMdd") & "' AND f_emision <= '" & dtpFechaFinal.Value.ToString("yyyyMMdd") & "'"


        Console.WriteLine(sql)
        Dim sc As New SQLCloud.SQLCloud
        sc.StartSQLCloud("cuenta@empresa.example", "<password>")
        If Not String.IsNullOrEmpty(sc.errorMensaje) Then
            MsgBox("Error en servicio: " & sc.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Only transfers still lacking sucursalOrigenNombre are revisited; each one's origin and
        ' destination device codes are looked up in dispositivos.
        Dim tt As Object = sc.SQLSelectAsDataTable("SELECT * FROM traspasos WHERE sucursalOrigenNombre IS NULL ORDER BY id ")
        For Each r As DataRow In tt.Rows
            ' Single quotes in the code are doubled before the value is placed inside the quoted
            ' SQL literal.
            Dim sucOrigen As DataTable = sc.SQLSelectAsDataTable("SELECT * FROM dispositivos WHERE dispositivo = '" & Replace("" & r("sucursalOrigen"), "'", "''") & "'")
            Dim sucDestino As DataTable = sc.SQLSelectAsDataTable("SELECT * FROM dispositivos WHERE dispositivo = '" & Replace("" & r("sucursal"), "'", "''") & "'")
            ' Names are written only when both devices are found; otherwise the row stays NULL and
            ' is retried on the next run.
            If sucOrigen.Rows.Count > 0 Then
                If sucDestino.Rows.Count > 0 Then
                    Console.WriteLine("Actualizando-->" & sc.SQLExec("UPDATE traspasos SET sucursalOrigenNombre = '" & Replace("" & sucOrigen.Rows(0).Item("nombre"), "'", "''") & "', sucursalDestinoNombre = '" & Replace("" & sucDestino.Rows(0).Item("nombre"), "'", "''") & "' WHERE id = " & r("id")))
                End If
            End If
            ' This loop runs on the form's thread, so DoEvents lets the window repaint between
            ' updates.
            Application.DoEvents()
        Next
        ' Same flujoconcentrado index as the deposit report, created here as well so either report
        ' can run first.
        Console.WriteLine("1-->" & sc.SQLExec("CREATE INDEX IF NOT EXISTS [fujoconcentrado_fecha] ON [flujoconcentrado]([fecha]  ASC,[areadenegocio]  ASC)"))
        Console.WriteLine("-->" & sc.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))

        ' Runs only after the name backfill, so the report sees the names just written.
        Dim tblDatos As Object = sc.SQLSelectAsDataTable(sql)
        Console.WriteLine(sc.errorMensaje)
        If tblDatos Is Nothing Then
            Console.WriteLine(sql)
            Exit Sub
        End If
        Dim report As Object = sc.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'TRANSFER'")
        If report.Rows.Count > 0 Then
            reporte.LoadReportByString(report.Rows(0)("codigo"))
            Console.WriteLine("Reporte existe")
        End If

        reporte.LoadData(tblDatos, "Datos")
        reporte.SincronizaDatos()
        reporte.ShowReport()

        Dim reportsaved As Object = sc.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'TRANSFER'")
        sc.Reset()
        If reportsaved.Rows.Count = 0 Then
            sc.CreateInsert("reportes")
        Else
            sc.CreateUpdate("reportes", "reporte = 'TRANSFER'")
        End If

        sc.AddField("reporte", "TRANSFER")
        sc.AddField("descripcion", "TRANSFER")
        sc.AddField("codigo", reporte.saveReportAsString)

        Console.WriteLine("Reporte salvado: " & sc.Exec())
    End Sub


    ''' <summary>
    ''' Status report built from the grid itself rather than from a query, then opened in the layout
    ''' designer so the STATUS layout can be edited and saved.
    ''' </summary>
    Private Sub btnStatus_Click(sender As Object, e As EventArgs) Handles btnStatus.Click
        Dim reporte As New ReportesCLOUD

        '
        'columns
        '
        Dim dt As New DataTable("CLOUD")
        For Each c As DataGridViewColumn In dgv.Columns
            ' Table columns take the grid's column names, which are the field names a saved STATUS
            ' layout binds to.
            dt.Columns.Add(c.Name)
        Next
        '
        'rows
        '
        For Each row As DataGridViewRow In dgv.Rows
            ' Reads cells 0 through 10 by position, matching the eleven columns formateaGrid adds;
            ' a column added there needs another entry here.
            dt.Rows.Add(row.Cells(0).Value, row.Cells(1).Value, row.Cells(2).Value, row.Cells(3).Value, row.Cells(4).Value, row.Cells(5).Value, row.Cells(6).Value, row.Cells(7).Value, row.Cells(8).Value, row.Cells(9).Value, row.Cells(10).Value)
        Next

        Dim sc As New SQLCloud.SQLCloud
        sc.StartSQLCloud("cuenta@empresa.example", "<password>")
        If Not String.IsNullOrEmpty(sc.errorMensaje) Then
            MsgBox("Error en servicio: " & sc.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Console.WriteLine("-->" & sc.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))
        Dim report As Object = sc.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'STATUS'")
        If report.Rows.Count > 0 Then
            reporte.LoadReportByString(report.Rows(0)("codigo"))
            Console.WriteLine("Reporte existe")
        End If

        reporte.LoadData(dt, "Datos")
        reporte.SincronizaDatos()
        ' Opens the designer instead of only previewing, so the layout saved below reflects
        ' whatever was edited in it.
        reporte.DesignReport()

        Dim reportsaved As Object = sc.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'STATUS'")
        sc.Reset()
        If reportsaved.Rows.Count = 0 Then
            sc.CreateInsert("reportes")
        Else
            sc.CreateUpdate("reportes", "reporte = 'STATUS'")
        End If

        sc.AddField("reporte", "STATUS")
        sc.AddField("descripcion", "STATUS")
        sc.AddField("codigo", reporte.saveReportAsString)

        Console.WriteLine("Reporte salvado: " & sc.Exec())
    End Sub

    ''' <summary>
    ''' Body of thread tr1: copies fingerprint users from every listed branch into usuariosglobales
    ''' and marks each branch with the outcome.
    ''' </summary>
    Public Sub actualizaProcesos()
        Try
            ' Adds the tracking columns to sucursal on each run; the results of these two
            ' statements are not checked.
            sql.SQLExec("ALTER TABLE sucursal ADD version2 INT")
            sql.SQLExec("ALTER TABLE sucursal ADD dispositivo NVARCHAR(40)")
            ' Copies each branch's fingerprint users into usuariosglobales in the central
            ' database, one branch at a time on the form's thread (the grid and the one sql are
            ' not thread-safe).
            Parallel.For(0, dgv.Rows.Count, (Sub(Index) dgv.Invoke(Sub()
                                                 Console.WriteLine(Index)
                                                 Dim s As Object
                                                 ' Finds the branch's connection details in the
                                                 ' central sucursal table by the code shown in the
                                                 ' row.
                                                 s = sql.SQLTable("SELECT * FROM sucursal WHERE sucursal = '" & Replace("" & dgv.Rows(Index).Cells("Sucursal").Value, "'", "''") & "'", ConnectionString)
                                                 ' The branch connection targets a SQLEXPRESS
                                                 ' instance over TCP at the row's ip and puerto, with
                                                 ' basedatos as catalog and usuariodb/passworddb as
                                                 ' login.
                                                 Dim conn As String = "Data Source=TCP:" & s.Rows(0)("ip") & "\SQLEXPRESS," & s.Rows(0)("puerto") & "; Initial Catalog = " & s.Rows(0)("basedatos") & "; Persist Security Info=True; User ID=" & s.Rows(0)("usuariodb") & ";Password=" & s.Rows(0)("passworddb") & ""
                                                 Dim sqlSucursal As New SQLServerTools
                                                 sqlSucursal.SetConnection(conn)
                                                 ' Users that have fingerprints, with their names;
                                                 ' the IS NOT NULL test drops fingerprints whose user
                                                 ' has no usuarios row, so the LEFT JOIN behaves as
                                                 ' an inner join.
                                                 Dim usuarios As Object = sqlSucursal.SQLTable("SELECT b.usuario, b.nombre, a.dedo FROM usuarioshuella As a LEFT JOIN usuarios As b ON a.USUARIO = b.usuario WHERE b.usuario IS NOT NULL", sqlSucursal.ConnectionString)
                                                 For Each u As DataRow In usuarios.Rows
                                                     ' A user counts as already copied when branch, user
                                                     ' and finger all match; those are skipped, so
                                                     ' re-running inserts only new fingerprints.
                                                     Dim existe As Object = sql.SQLTable("SELECT * FROM usuariosglobales WHERE areadenegocio = '" & Replace("" & dgv.Rows(Index).Cells("Sucursal").Value, "'", "''") & "' AND usuario = '" & Replace("" & u("usuario"), "'", "''") & "' AND huella = '" & Replace("" & u("dedo"), "'", "''") & "'", ConnectionString)
                                                     If existe.Rows.Count = 0 Then
                                                         ' The shared central helper is reset before each
                                                         ' insert so no fields from a previous build carry
                                                         ' over.
                                                         sql.Reset()
                                                         sql.CreateInsert("usuariosglobales")
                                                         sql.AddField("areadenegocio", dgv.Rows(Index).Cells("Sucursal").Value)
                                                         sql.AddField("usuario", u("usuario"))
                                                         sql.AddField("huella", u("dedo"))
                                                         sql.AddField("nombreareadenegocio", dgv.Rows(Index).Cells("nombre").Value)
                                                         sql.AddField("nombre", u("nombre"))
                                                         Dim resultado As String = sql.Exec()
                                                         ' Exec reports success with the text "Ok.". Any
                                                         ' other text marks the branch version2 = 0 and
                                                         ' paints the row red, and Return leaves this
                                                         ' branch's delegate while other branches continue.
                                                         If resultado <> "Ok." Then
                                                             Console.WriteLine("Error al guardar usuario: " & resultado)
                                                             sql.SQLExec("UPDATE sucursal SET version2 = 0 WHERE sucursal = '" & Replace("" & dgv.Rows(Index).Cells("Sucursal").Value, "'", "''") & "'")
                                                             For Each cell As DataGridViewCell In dgv.Rows(Index).Cells
                                                                 cell.Style.BackColor = Color.Red
                                                             Next
                                                             Return
                                                         End If
                                                         Console.WriteLine("Usurioa: areadenegocio = '" & dgv.Rows(Index).Cells("Sucursal").Value & "' AND usuario = '" & u("usuario") & "' AND huella = '" & u("dedo") & "'" & resultado)
                                                     End If
                                                 Next
                                                 ' After every user is handled the branch gets
                                                 ' version2 = 1, a fixed value rather than the
                                                 ' version field, and its row turns green.
                                                 sql.SQLExec("UPDATE sucursal SET version2 = 1 WHERE sucursal = '" & Replace("" & dgv.Rows(Index).Cells("Sucursal").Value, "'", "''") & "'")
                                                 For Each cell As DataGridViewCell In dgv.Rows(Index).Cells
                                                     cell.Style.BackColor = Color.LightGreen
                                                 Next
                                             End Sub)))
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Updates one branch: pushes the format row rFormato into the branch database through
    ''' procesaProceso, then records the result in sucursal.version2 and in the grid row.
    ''' </summary>
    Public Sub actualizaSucursal(ByVal r As DataGridViewRow, rFormato As DataRow)
        Dim s As DataTable
        s = sql.SQLTable("SELECT * FROM sucursal WHERE sucursal = '" & r.Cells("Sucursal").Value.ToString.Replace("'", "''") & "'", ConnectionString)
        ' Only a warning: execution continues, and with no row the Rows(0) read inside the Try
        ' throws, so the Catch marks the row as an error.
        If s.Rows.Count = 0 Then
            MsgBox("Una sucursal fue eliminada durante el proceso de análisis: " & r.Cells("Sucursal").Value.ToString, MsgBoxStyle.Critical)
        End If
        Try
            ' Branch connection string built the same way as in actualizaProcesos, from the
            ' branch's sucursal row.
            Dim Conn As String = "Data Source=TCP:" & s.Rows(0).Item("ip") & "\SQLEXPRESS," & s.Rows(0).Item("puerto") & "; Initial Catalog = " & s.Rows(0).Item("basedatos") & "; Persist Security Info=True; User ID=" & s.Rows(0).Item("usuariodb") & ";Password=" & s.Rows(0).Item("passworddb") & ""
            Dim msg As String = procesaProceso(rFormato, Conn, r.Cells("Sucursal").Value.ToString)
            If msg = "Ok." Then
                ' Success stores the current version, which removes the branch from the pending
                ' list built by iniciaGridActualizacion.
                sql.SQLExec("UPDATE sucursal SET version2 = " & version.ToString & " WHERE sucursal = '" & r.Cells("Sucursal").Value.ToString.Replace("'", "''") & "'")
                For Each cell As DataGridViewCell In r.Cells()
                    cell.Style.BackColor = Color.LightGreen
                Next
                r.Cells("Estado").Value = "Ok."
            Else
                ' Any message other than "Ok." resets version2 to 0, keeps the branch pending, and
                ' shows the message in Observaciones.
                sql.SQLExec("UPDATE sucursal SET version2 = 0 WHERE sucursal = '" & r.Cells("Sucursal").Value.ToString.Replace("'", "''") & "'")
                For Each cell As DataGridViewCell In r.Cells()
                    cell.Style.BackColor = Color.Red
                Next
                r.Cells("Estado").Value = "Error"
                r.Cells("Observaciones").Value = msg
            End If

        Catch ex As Exception
            For Each cell As DataGridViewCell In r.Cells()
                cell.Style.BackColor = Color.Red
            Next
            Dim msg As String = ex.ToString
            ' When the exception text contains this code, the long text is replaced by a short
            ' communication-problem note; any other exception shows its full text.
            If msg.IndexOf("0x80131904") >= 0 Then
                msg = "Problema de comunicación"
            End If
            r.Cells("Observaciones").Value = msg
            r.Cells("Estado").Value = "Error"
            Console.WriteLine(ex.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Detailed sales report over ventasacumuladas joined to partidasacumuladas, either for one
    ''' selected branch or for all, opened in the designer so the layout can be edited.
    ''' </summary>
    Private Sub btnVentas_Click(sender As Object, e As EventArgs) Handles btnVentas.Click
        Dim reporte As New ReportesCLOUD
        Dim sql As String = ""
        Dim selecciona As Boolean = False

        ' Only a Yes answer restricts the report; any other answer covers every branch.
        Select Case MsgBox("Solo la sucursal seleccionada", MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
            Case MsgBoxResult.Yes
                selecciona = True
        End Select
        If selecciona Then
            If dgv.SelectedRows.Count = 0 Then
                MsgBox("Seleccione una sucursal", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Dim s As New SQLServerTools
            s.SetConnection(ConnectionString)
            ' The branch's device code comes from sucursal.dispositivo, the column procesaProceso
            ' fills from the branch's cfd_datos.
            Dim servers As Object = s.SQLTable("SELECT * FROM sucursal WHERE sucursal = '" & Replace("" & dgv.SelectedRows(0).Cells("Sucursal").Value, "'", "''") & "'", ConnectionString)

            ' Headers and lines are matched on rfc and guid, and amounts are rounded to four
            ' decimals. The last condition limits rows to the selected branch's device.
            sql = "SELECT a.rfc, a.guid, a.dispositivo, a.venta, a.cliente, a.email, a.vendedor, a.fechaEmision, a.vencimiento, a.horaEmision, round(a.tipoDeCambio,4) As 'tipoDeCambio', a.serieDocumento,  a.folio, a.estacion, a.usuario, a.usufecha, a.usuhora, round(a.total,4) As 'total', a.formaDePago, a.latitud, a.longitud , a.nombreDispositivo, a.sucursal, a.cancelado, a.areadenegocio, round(a.importe, 4) As 'importe', round( a.impuesto, 4 ) As 'impuesto', a.estado, a.tipo_doc, a.formaPago1, a.formaPago2, a.formaPago3, round(a.Pago1,4) As 'Pago1', round( a.Pago2, 4 ) As 'Pago2', round( a.Pago3, 4 ) As 'Pago3', b.id, b.sku, b.idpartida, b.descripcion, round(b.precio, 4) As 'precio', round( b.cantidad, 4 ) As 'cantidad', b.fecha, b.hora, b.unidad, round(b.descuento, 4) As 'descuento', round( b.costoPromedio, 4 ) As 'costoPromedio', round( b.costoUltimo, 4) As 'costoUltimo', b.sku2, b.descripcion2, round(b.cantidad2, 4 ) As 'cantidad2', b.cuentaPredial , round(b.iva, 4) As 'iva', round(b.ieps,4) As 'ieps', round( b.impuesto, 4 ) As 'impuesto', round( b.impuesto_ds, 4 ) As 'impuesto_ds', round( b.bonificacion, 4 ) As 'bonificacion', round(b.vdescuento,4) As 'vdescuento', round( b.porcentajeImpuesto, 4 ) As porcentajeImpuesto, round( b.preciobase, 4 ) As 'preciobase', b.nombreImpuesto, round( b.iepslitro, 4 ) As 'iepslitro' FROM ventasacumuladas As a, partidasacumuladas As b WHERE a.rfc = b.rfc And a.guid = b.guid And a.fechaEmision >= '" & dtpFechaInicial.Value.ToString("yyyy-MM-dd") & "' And a.fechaEmision <= '" & dtpFechaFinal.Value.ToString("yyyy-MM-dd") & "' AND dispositivo = '" & Replace("" & servers.Rows(0).Item("dispositivo"), "'", "''") & "'"
        Else
            sql = "SELECT a.rfc, a.guid, a.dispositivo, a.venta, a.cliente, a.email, a.vendedor, a.fechaEmision, a.vencimiento, a.horaEmision, round(a.tipoDeCambio,4) As 'tipoDeCambio', a.serieDocumento,  a.folio, a.estacion, a.usuario, a.usufecha, a.usuhora, round(a.total,4) As 'total', a.formaDePago, a.latitud, a.longitud , a.nombreDispositivo, a.sucursal, a.cancelado, a.areadenegocio, round(a.importe, 4) As 'importe', round( a.impuesto, 4 ) As 'impuesto', a.estado, a.tipo_doc, a.formaPago1, a.formaPago2, a.formaPago3, round(a.Pago1,4) As 'Pago1', round( a.Pago2, 4 ) As 'Pago2', round( a.Pago3, 4 ) As 'Pago3', b.id, b.sku, b.idpartida, b.descripcion, round(b.precio, 4) As 'precio', round( b.cantidad, 4 ) As 'cantidad', b.fecha, b.hora, b.unidad, round(b.descuento, 4) As 'descuento', round( b.costoPromedio, 4 ) As 'costoPromedio', round( b.costoUltimo, 4) As 'costoUltimo', b.sku2, b.descripcion2, round(b.cantidad2, 4 ) As 'cantidad2', b.cuentaPredial , round(b.iva, 4) As 'iva', round(b.ieps,4) As 'ieps', round( b.impuesto, 4 ) As 'impuesto', round( b.impuesto_ds, 4 ) As 'impuesto_ds', round( b.bonificacion, 4 ) As 'bonificacion', round(b.vdescuento,4) As 'vdescuento', round( b.porcentajeImpuesto, 4 ) As porcentajeImpuesto, round( b.preciobase, 4 ) As 'preciobase', b.nombreImpuesto, round( b.iepslitro, 4 ) As 'iepslitro' FROM ventasacumuladas As a, partidasacumuladas As b WHERE a.rfc = b.rfc And a.guid = b.guid And a.fechaEmision >= '" & dtpFechaInicial.Value.ToString("yyyy-MM-dd") & "' And a.fechaEmision <= '" & dtpFechaFinal.Value.ToString("yyyy-MM-dd") & "'"
        End If
        Console.WriteLine(sql)
        Dim sc As New SQLCloud.SQLCloud
        sc.StartSQLCloud("cuenta@empresa.example", "<password>")
        If Not String.IsNullOrEmpty(sc.errorMensaje) Then
            MsgBox("Error en servicio: " & sc.errorMensaje(), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Console.WriteLine("-->" & sc.SQLExec("CREATE TABLE IF NOT EXISTS reportes (reporte TEXT, descripcion TEXT, codigo TEXT )"))
        Console.WriteLine("-->" & sc.SQLExec("CREATE INDEX IF NOT EXISTS reportes_reporte (reporte)"))
        ' The same query text is used in both modes; only the extra dispositivo condition differs.
        Dim tblDatos As Object = sc.SQLSelectAsDataTable(sql)
        Console.WriteLine(sc.errorMensaje)
        If tblDatos Is Nothing Then
            Console.WriteLine(sql)
            Exit Sub
        End If
        Dim report As Object = sc.SQLSelectAsDataTable("SELECT * FROM reportes WHERE reporte = 'VENTASDETALLADO'")
        If report.Rows.Count > 0 Then
            reporte.LoadReportByString(report.Rows(0)("codigo"))
            Console.WriteLine("Reporte existe")
        End If

        reporte.LoadData(tblDatos, "Datos")
        reporte.SincronizaDatos()
        ' Designer rather than preview, so the VENTASDETALLADO layout can be changed before it is
        ' saved below.
        reporte.DesignReport()
        Dim reportsaved As Object = sc.SQLSelectAsDataTable("SELECT reporte FROM reportes WHERE reporte = 'VENTASDETALLADO'")
        sc.Reset()
        If reportsaved.Rows.Count = 0 Then
            sc.CreateInsert("reportes")
        Else
            sc.CreateUpdate("reportes", "reporte = 'VENTASDETALLADO'")
        End If

        sc.AddField("reporte", "VENTASDETALLADO")
        sc.AddField("descripcion", "VENTAS DETALLADO")
        sc.AddField("codigo", reporte.saveReportAsString)
        Console.WriteLine("Reporte salvado: " & sc.Exec())
    End Sub

    ''' <summary>
    ''' Compares one branch's local sales with its cloud sales for the chosen dates and writes
    ''' totals, ticket counts, difference, last connection and a colour-coded state into the grid
    ''' row.
    ''' </summary>
    Public Sub analizaSucursal(r As DataGridViewRow)
        Dim s As DataTable
        ' Me.sql names the shared central helper because the local string sql declared below hides
        ' the field.
        s = Me.sql.SQLTable("SELECT * FROM sucursal WHERE sucursal = '" & r.Cells("Sucursal").Value.ToString.Replace("'", "''") & "'", ConnectionString)
        If s.Rows.Count = 0 Then
            MsgBox("Una sucursal fue eliminada durante el proceso de análisis: " & r.Cells("Sucursal").Value.ToString, MsgBoxStyle.Critical)
        End If
        ' Holds the text of the branch queries, not a connection.
        Dim sql As String = ""
        Try
            Dim Sucursalsql As Object = New SQLServerTools
            Dim cadenaConexion As String = "Data Source=TCP:" & s.Rows(0).Item("ip") & "\SQLEXPRESS," & s.Rows(0).Item("puerto") & "; Initial Catalog = " & s.Rows(0).Item("basedatos") & "; Persist Security Info=True; User ID=" & s.Rows(0).Item("usuariodb") & ";Password=" & s.Rows(0).Item("passworddb") & ""
            Sucursalsql.SetConnection(cadenaConexion)
            sql = "SELECT * FROM cfd_datos"
            ' The branch's first cfd_datos row provides its cloud device id; with no rows the
            ' branch is only noted as not configured, and its colour and state are left unchanged.
            Dim cfd As Object = Sucursalsql.SQLTable(sql, Sucursalsql.ConnectionString)
            If cfd.Rows.Count = 0 Then
                r.Cells("Observaciones").Value = "Esta sucursal no esta configurada para el uso de la nube"
                Exit Sub
            End If
            Dim cuenta As String = "cuenta@empresa.example"
            Dim password As String = "<password>"
            Dim cloud As New SQLCloud.SQLCloud
            ' A new cloud session per branch; an error after starting turns the row orange with a
            ' warning.
            cloud.StartSQLCloud(cuenta, password)
            If Not String.IsNullOrEmpty(cloud.errorMensaje) Then
                For Each cell As DataGridViewCell In r.Cells()
                    cell.Style.BackColor = Color.Orange
                Next
                r.Cells("Estado").Value = "Advertencia"
                r.Cells("Observaciones").Value = "Error en datos de la nube: " & cloud.errorMensaje
                Exit Sub
            End If
            ' Cloud side: ticket count and total of ventasacumuladas for this device within the
            ' inclusive yyyy-MM-dd range.
            Dim ventasnube As Object = cloud.SQLSelectAsDataTable("SELECT COUNT(*) AS numeroTickets, SUM( total ) As 'VentasDia' FROM ventasacumuladas WHERE dispositivo = '" & Replace("" & cfd.Rows(0).Item("iddispositivo"), "'", "''") & "' AND fechaEmision >= '" & dtpFechaInicial.Value.ToString("yyyy-MM-dd") & "' AND fechaEmision <= '" & dtpFechaFinal.Value.ToString("yyyy-MM-dd") & "'")
            If Not String.IsNullOrEmpty(cloud.errorMensaje) Then
                For Each cell As DataGridViewCell In r.Cells()
                    cell.Style.BackColor = Color.Brown
                Next
                r.Cells("Observaciones").Value = "Error al calcular venta: " & cloud.errorMensaje
                r.Cells("Estado").Value = "Error"
                Exit Sub
            End If
            Dim Ventasglobal As Decimal = 0
            ' SUM returns NULL when no rows match, so the cloud total stays 0 in that case.
            If Not IsDBNull(ventasnube.Rows(0).Item("VentasDia")) Then
                Ventasglobal = ventasnube.Rows(0).Item("VentasDia")
            End If
            r.Cells("VentasNube").Value = Ventasglobal
            ' Local side: completed ('CO') REM tickets with a non-zero ticket number, each valued
            ' at (importe + impuesto + iespecial) × tipo_cam. For example 100 + 16 + 0 at rate 1
            ' gives 116. Dates use compact yyyyMMdd form.
            sql = "SELECT COUNT(*) AS numeroTickets, SUM( (ventas.importe + ventas.impuesto + ventas.iespecial) * ventas.tipo_cam ) AS 'TOTAL' FROM ventas WHERE ventas.estado = 'CO' AND ventas.tipo_doc = 'REM' AND ventas.ticket <> 0 AND ventas.f_emision >= '" & dtpFechaInicial.Value.ToString("yyyyMMdd") & "' AND ventas.f_emision <= '" & dtpFechaFinal.Value.ToString("yyyyMMdd") & "'"
            Dim ventasSucursal As Object = Sucursalsql.SQLTable(sql, Sucursalsql.ConnectionString)
            Dim Ventaslocal As Decimal = 0
            If Not IsDBNull(ventasSucursal.Rows(0).Item("Total")) Then
                Ventaslocal = ventasSucursal.Rows(0).Item("Total")
            End If
            Dim globalF As New GlobalFunctions
            r.Cells("rango").Value = dtpFechaInicial.Value.ToString("yyyy-MM-dd") & " " & dtpFechaFinal.Value.ToString("yyyy-MM-dd")
            r.Cells("fechaAnalisis").Value = Now.ToString("yyyy-MM-dd HH:mm:ss")
            r.Cells("VentasLocal").Value = Ventaslocal
            ' Shown as cloud count, a dash, then local count, e.g. "120-118"; the local count goes
            ' through Val2.
            r.Cells("numeroTickets").Value = ventasnube.Rows(0).Item("numeroTickets") & "-" & globalF.Val2(ventasSucursal.Rows(0).Item("numeroTickets"))
            For Each cell As DataGridViewCell In r.Cells()
                ' Cyan marks a row whose totals were filled; it stays cyan if the device lookup
                ' below fails.
                cell.Style.BackColor = Color.Cyan
            Next
            Dim diferencia As Decimal = 0
            Dim porcentaje As Decimal = 0
            ' The difference is a fraction of the local total. Local 1000 and cloud 850 give 150 /
            ' 1000 = 0.15, shown as 15% by the column's "p" format. With a local total of 0 the
            ' percentage stays 0 whatever the cloud holds.
            If Ventaslocal > 0 Then
                diferencia = Ventaslocal - Ventasglobal
                porcentaje = diferencia / Ventaslocal
                r.Cells("Diferencia").Value = porcentaje
            Else
                r.Cells("Diferencia").Value = 0
            End If

            ' Reads the device's last connection time from the cloud account; any message other
            ' than "Ok." is recorded and the state is left unset.
            Dim conexion As New dispositivo(cloud.getAccount, cfd.Rows(0).Item("iddispositivo"))
            conexion.obtenerdispositivo()
            If Not conexion.mensaje = "Ok." Then
                r.Cells("Observaciones").Value = "Error al obtener la ultima conexión: " & conexion.mensaje
                Exit Sub
            End If
            r.Cells("fecha").Value = conexion.ultimaconexion

            ' The check applies in both directions: 0.15 or -0.15 turns the row yellow, while 0.05
            ' turns it green with state "Ok.".
            If Math.Abs(porcentaje) >= 0.1 Then
                For Each cell As DataGridViewCell In r.Cells()
                    cell.Style.BackColor = Color.Yellow
                Next
                r.Cells("Estado").Value = "Diferencia en ventas alta"
            Else
                For Each cell As DataGridViewCell In r.Cells()
                    cell.Style.BackColor = Color.LightGreen
                Next
                r.Cells("Estado").Value = "Ok."
            End If


        Catch ex As Exception
            For Each cell As DataGridViewCell In r.Cells()
                cell.Style.BackColor = Color.Red
            Next
            Dim msg As String = ex.ToString
            ' Same short-message substitution as in actualizaSucursal.
            If msg.IndexOf("0x80131904") >= 0 Then
                msg = "Problema de comunicación"
            End If
            r.Cells("Observaciones").Value = msg
            r.Cells("Estado").Value = "Error"
            Console.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid with only the branches still needing the current version; columns are
    ''' cleared first because formateaGrid adds them again and would otherwise duplicate them.
    ''' </summary>
    Public Sub iniciaGridActualizacion()
        dgv.Columns.Clear()
        dgv.Rows.Clear()
        formateaGrid()
        ' Lists branches whose version2 differs from the current version, and those whose version2
        ' is still NULL (never updated), which <> alone would not match.
        Dim RS As Object = sql.SQLTable("SELECT * FROM sucursal WHERE version2 IS NULL OR version2 <> " & version.ToString, ConnectionString)
        For Each r As DataRow In RS.Rows
            ' Each row starts as "Pendiente", with zero totals and the branch description as its
            ' name; the arguments follow the column order of formateaGrid.
            AddRow(r("sucursal"), dtpFechaInicial.Value.ToString("yyyy-MM-dd") & " " & dtpFechaFinal.Value.ToString("yyyy-MM-dd"), Now.ToString("yyyy-MM-dd HH:mm:ss"), "", r("descrip"), 0, 0, 0, 0, "Pendiente", "")
        Next
    End Sub
    ''' <summary>
    ''' Fills the grid with every branch; unlike iniciaGridActualizacion it does not clear first, so
    ''' it is called once from Main on an empty grid.
    ''' </summary>
    Public Sub iniciaGrid()
        formateaGrid()
        Dim RS As Object = sql.SQLTable("SELECT * FROM sucursal", ConnectionString)
        For Each r As DataRow In RS.Rows
            AddRow(r("sucursal"), dtpFechaInicial.Value.ToString("yyyy-MM-dd") & " " & dtpFechaFinal.Value.ToString("yyyy-MM-dd"), Now.ToString("yyyy-MM-dd HH:mm:ss"), "", r("descrip"), 0, 0, 0, 0, "Pendiente", "")
        Next
    End Sub

    ''' <summary>
    ''' Runs against one branch database: resets a status flag on cancelled sales, records the
    ''' branch device id centrally, then inserts or updates one formatosdelta row from r. It returns
    ''' Exec's message, or "Error:" plus the exception text.
    ''' </summary>
    Public Function procesaProceso(r As DataRow, ConnectionString As String, Sucursal As String) As String
        Dim msg As String
        Try
            Dim objservers As Object
            Dim objformato As Object
            Dim s As New SQLServerTools
            s.SetConnection(ConnectionString)
            ' Clears statusazure on cancelled ('CA') sales from a fixed emission date onward.
            s.SQLExec("UPDATE ventas SET statusazure = NULL WHERE f_emision >= '20170106' AND estado = 'CA'")
            objservers = s.SQLTable("SELECT * FROM cfd_datos", s.ConnectionString)
            If objservers.Rows.Count > 0 Then
                ' Written through the central helper, not the branch one, so the central sucursal
                ' row receives the branch's device id.
                sql.SQLExec("UPDATE sucursal SET dispositivo = '" & Replace("" & objservers.Rows(0).Item("iddispositivo"), "'", "''") & "' WHERE sucursal = '" & Replace(Sucursal, "'", "''") & "'")
            End If
            ' This ConnectionString is the parameter, so the lookup runs on the branch database;
            ' the row is matched by r's formato.
            objformato = s.SQLTable("SELECT * FROM formatosdelta WHERE formato = '" & Replace("" & r("formato"), "'", "''") & "'", ConnectionString)
            ' Reset precedes choosing insert or update so fields from the earlier statements on s
            ' are not reused.
            s.Reset()
            If objformato.Rows.Count = 0 Then
                s.CreateInsert("formatosdelta")
            Else
                s.CreateUpdate("formatosdelta", "formato = '" & Replace("" & r("formato"), "'", "''") & "'")
            End If

            s.AddField("codigo", r("codigo"))
            s.AddField("descrip", r("descrip"))
            s.AddField("formato", r("formato"))
            s.AddField("grupo", "")
            s.AddField("catalogo", "" & r("catalogo"))
            s.AddField("referencias", "" & r("referencias"))
            s.AddField("tipo", r("tipo"))
            s.AddField("usuario", "OPERADOR")
            ' usufecha gets the full current date-time and usuhora its time as HH:mm:ss text.
            s.AddField("usufecha", Now)
            s.AddField("usuhora", Now.ToString("HH:mm:ss"))
            s.CreateQuery()
            ' "Ok." from Exec is what actualizaSucursal treats as success; any exception becomes
            ' an "Error:" message, so callers always get a string back.
            msg = s.Exec()

        Catch ex As Exception
            msg = "Error:" & ex.ToString
        End Try
        Return msg
    End Function
    ''' <summary>
    ''' Defines the eleven grid columns. Their names are used by the analysis and update routines,
    ''' and their order must match AddRow and the positional copy in btnStatus_Click.
    ''' </summary>
    Public Sub formateaGrid()
        'iniciación de columnas de dgv
        Dim i As Integer = dgv.Columns.Add("Sucursal", "Sucursal")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        i = dgv.Columns.Add("rango", "Rango de fechas")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        i = dgv.Columns.Add("fechaAnalisis", "Fecha de analísis")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        i = dgv.Columns.Add("fecha", "Ultima fecha conexión")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        i = dgv.Columns.Add("nombre", "Nombre de la sucursal")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        i = dgv.Columns.Add("ventasNube", "VentasNube")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        ' Currency format for the sales totals.
        dgv.Columns(i).DefaultCellStyle.Format = "c"
        i = dgv.Columns.Add("VentasLocal", "VentasLocal")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        dgv.Columns(i).DefaultCellStyle.Format = "c"
        i = dgv.Columns.Add("Diferencia", "Diferencia")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        ' Percent format: Diferencia holds a fraction, so 0.15 appears as 15%.
        dgv.Columns(i).DefaultCellStyle.Format = "p"
        ' Text column holding the "cloud-local" ticket pair built in analizaSucursal.
        i = dgv.Columns.Add("numeroTickets", "Número Tickets Nube-Local")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        i = dgv.Columns.Add("Estado", "Estado")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        i = dgv.Columns.Add("Observaciones", "Observaciones")
        dgv.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
    End Sub

    ''' <summary>
    ''' Adds one row with values in column order; the arguments must stay aligned with the columns
    ''' added in formateaGrid.
    ''' </summary>
    Public Sub AddRow(ByVal sucursal As String, ByVal rango As String, ByVal fecha As String, ByVal fechaConexion As String, ByVal nombre As String, ByVal ventasNube As Decimal, ByVal ventasLocal As Decimal, ByVal Diferencia As Decimal, ByVal numeroTickets As String, ByVal Estado As String, ByVal Observaciones As String)
        dgv.Rows.Add(sucursal, rango, fecha, fechaConexion, nombre, ventasNube, ventasLocal, Diferencia, numeroTickets, Estado, Observaciones)
    End Sub

End Class
