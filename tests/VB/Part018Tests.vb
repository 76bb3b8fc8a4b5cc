Imports System.Drawing
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>The head office of 018 and 036: its database, its branches' databases and the form's windows.</summary>
Module Oficina
    ''' <summary>A new head-office database (the POS database the form is started with).</summary>
    Function NuevaOficina() As String
        ' The head office runs on a different port from the branches. A connection string with no
        ' ",1433;" is left unchanged.
        Return NuevaBase().Replace(",1433;", ",53800;")
    End Function

    ''' <summary>A branch database on the stores' port, registered in the head office's sucursal; answers its connection string.</summary>
    Function NuevaSucursal(oficina As String, sucursal As String, dispositivo As String, Optional puerto As String = "1400") As String
        ' Branches use port 1400 unless told otherwise. A port that no server listens on, such as
        ' 1, gives a branch the form cannot reach.
        Dim cs = NuevaBase().Replace(",1433;", "," & puerto & ";")
        ' The head office finds the branch through this row: its address, its port, its catalogue
        ' name taken from the connection string, and its credentials. A version and version2 of 0
        ' mark the branch as not up to date.
        Inserta(oficina, "sucursal", "sucursal", sucursal, "descrip", "Sucursal " & sucursal, "ip", "127.0.0.1", "puerto", puerto,
                "basedatos", New SqlClient.SqlConnectionStringBuilder(cs).InitialCatalog, "usuariodb", "sa", "passworddb", "pos", "version", 0, "version2", 0)
        ' An empty device leaves the branch without cfd_datos, which is the case of a branch not
        ' set up for the cloud.
        If dispositivo <> "" Then Inserta(cs, "cfd_datos", "iddispositivo", dispositivo)
        Return cs
    End Function

    ''' <summary>A closed ticket of the branch for today.</summary>
    Sub Ticket(cs As String, importe As Decimal, impuesto As Decimal)
        ' The form counts each ticket locally as importe plus impuesto, so 100 and 16 count as
        ' 116.
        Inserta(cs, "ventas", "estado", "CO", "tipo_doc", "REM", "ticket", 1, "f_emision", Today, "importe", importe, "impuesto", impuesto, "iespecial", 0D, "tipo_cam", 1D)
    End Sub

    ''' <summary>Starts the part as the host does (RunFromDatabase) and answers the form it shows.</summary>
    Function Abre(parte As String, oficina As String) As Form
        ' Ejecuta answers an empty string when the part started. Last picks the newest form from
        ' the part's assembly, so a reopened part gives its latest window.
        Assert.Equal("", Ejecuta(parte, oficina))
        Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.GetType().Assembly.GetName().Name = parte)
    End Function

    Function Control(forma As Form, nombre As String) As Object
        ' The search covers nested containers. Single throws when the name is missing or appears
        ' more than once.
        Return forma.Controls.Find(nombre, True).Single()
    End Function

    ''' <summary>The grid's rows as {Sucursal, Estado, colour}.</summary>
    Function Filas(forma As Form, Optional grid As String = "dgv") As String()()
        ' A cell whose colour was never set gives an empty colour name instead of a default
        ' colour's name.
        Return CType(Control(forma, grid), DataGridView).Rows.Cast(Of DataGridViewRow).
            Select(Function(r) {Convert.ToString(r.Cells(0).Value), Convert.ToString(r.Cells("Estado").Value), If(r.Cells(0).Style.BackColor.IsEmpty, "", r.Cells(0).Style.BackColor.Name)}).ToArray()
    End Function

    ''' <summary>
    ''' Runs an action while a watcher closes each modal window it opens (message boxes, the report
    ''' windows) after handing it to alAbrir; answers what the windows showed.
    ''' </summary>
    Function Atendiendo(accion As Action, Optional alAbrir As Action(Of Form) = Nothing) As List(Of String)
        Dim vistas As New List(Of String)
        Dim atendidas As New HashSet(Of Form)
        Dim fin As New ManualResetEvent(False)
        ' Modal windows block accion on the calling thread, so a separate watcher thread has to
        ' close them.
        Dim vigia As New Thread(
            Sub()
                ' WaitOne(100) polls every 100 ms and returns True once fin is set, which ends the
                ' loop.
                Do Until fin.WaitOne(100)
                    ' HashSet.Add returns False for a form already seen, so each modal window is
                    ' handled once even though it stays open across several polls.
                    For Each v In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso atendidas.Add(f)).ToArray()
                        ' The work is posted to the window's own thread, where its modal loop runs
                        ' it. Reading and closing the window from the watcher thread would cross
                        ' threads.
                        v.BeginInvoke(New Action(
                            Sub()
                                SyncLock vistas
                                    ' The text from Dialogo.Aviso is used when it is not Nothing;
                                    ' otherwise the window's title and every text box's content,
                                    ' joined by line feeds.
                                    vistas.Add(If(Dialogo.Aviso(v), v.Text & vbLf & String.Join(vbLf, v.Controls.OfType(Of TextBox).Select(Function(t) t.Text))))
                                End SyncLock
                                ' The callback sees the window before it closes.
                                alAbrir?.Invoke(v)
                                v.Close()
                            End Sub))
                    Next
                Loop
            End Sub)
        vigia.Start()
        Try
            accion()
        Finally
            ' Setting fin and joining runs even when accion throws, so no watcher outlives the
            ' call.
            fin.Set()
            vigia.Join()
        End Try
        Return vistas
    End Function

    ''' <summary>Waits for a thread the form started, handling meanwhile the form's messages (the work it hands to the form).</summary>
    Sub Espera(hilo As Thread)
        Dim limite = Now.AddSeconds(60)
        ' Join(20) returns True once the thread ends. Meanwhile DoEvents lets work that the thread
        ' hands to the form run on this thread; without it, such a thread could wait forever.
        Do Until hilo.Join(20)
            ' After 60 s the test fails instead of hanging.
            Assert.True(Now < limite, "el hilo no terminó")
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>Counts the grid's cells written off the form's thread: Mono's drawing library is not thread-safe.</summary>
    Function CeldasAjenas(dgv As DataGridView) As Func(Of Integer)
        Dim cuenta = 0
        ' A CellValueChanged raised off the form's thread is counted. The count uses Interlocked
        ' because such events come from other threads.
        AddHandler dgv.CellValueChanged, Sub() If dgv.InvokeRequired Then Interlocked.Increment(cuenta)
        ' The closure reads the count when it is called, so create it before the work and call it
        ' afterwards.
        Return Function() cuenta
    End Function
End Module

''' <summary>A test of 018 or 036: the cloud account of the form's fixed user, a new head office, the form (closed at the end).</summary>
Public MustInherit Class PruebaDeOficina
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own cloud session and its own head-office database.
    ''' </summary>
    Protected ReadOnly nube As SQLCloud.SQLCloud
    Protected ReadOnly oficina As String = NuevaOficina()
    Protected forma As Form

    Protected Sub New(password As String)
        ' The account belongs to the user the form logs in with, so it must exist before the form
        ' opens. The derived class supplies the password.
        nube = Sesion(NuevaCuenta("cuenta@empresa.example", password))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' forma is Nothing when a test failed before opening the form.
        forma?.Close()
    End Sub

    ''' <summary>Procesos with one branch never updated (its version column still NULL); answers its sucursal row afterwards.</summary>
    Protected Function ProcesosConVersionNula(parte As String, columna As String) As Object()
        ' This is the only branch, so the UPDATE below with no WHERE affects only this branch.
        NuevaSucursal(oficina, "NUEVA", "DISP-U")
        Dim sql As New SQLServerTools
        sql.SetConnection(oficina)
        Assert.Equal("Ok.", sql.SQLExec("UPDATE sucursal SET " & columna & " = NULL"))
        forma = Abre(parte, oficina)
        ' PerformClick starts the push. The grid lists the chosen branch before thread tr1
        ' finishes.
        CType(Control(forma, "btnProcesos"), Button).PerformClick()
        Assert.Equal({"NUEVA"}, Filas(forma).Select(Function(f) f(0)))
        ' tr1 is read late-bound from the form. Its work must finish before the sucursal row is
        ' read.
        Espera(CObj(forma).tr1)
        ' Answers the branch and the column's new value, for example {"NUEVA", 1} once the push
        ' has run.
        Return Tabla(oficina, "SELECT sucursal, " & columna & " FROM sucursal").Rows(0).ItemArray
    End Function

    ''' <summary>Kardex and Estatus on an account that has no reportes table yet: each saves its layout.</summary>
    Protected Sub ReportesDeCuentaNueva(parte As String)
        ' The kardex report reads movsinvconcentrado, so that table is created first; the new
        ' account has no reportes table yet.
        Assert.Equal("Ok.", nube.SQLExec("CREATE TABLE movsinvconcentrado (id INTEGER PRIMARY KEY, areadenegocio TEXT, ARTICULO TEXT, tipo_movim TEXT, tipodescripcion TEXT, OPERACION TEXT, F_MOVIM TEXT, CANTIDAD NUMERIC, PRECIO_VTA NUMERIC, EXISTENCIA NUMERIC, usuarionombre TEXT, no_referen NUMERIC)"))
        forma = Abre(parte, oficina)
        For Each boton In {"btnKardex", "btnStatus"}
            ' reportes is dropped before each button, so each click has to create it again and
            ' save exactly one layout.
            Assert.Equal("Ok.", nube.SQLExec("DROP TABLE reportes"))
            Atendiendo(Sub() CType(Control(forma, boton), Button).PerformClick())
            Assert.Equal(1, nube.SQLSelectAsDataTable("SELECT reporte FROM reportes").Rows.Count)
        Next
    End Sub
End Class

''' <summary>018: the head-office branch monitor, on a head office and branches the tests fill.</summary>
Public Class Part018Tests
    Inherits PruebaDeOficina

    Public Sub New()
        MyBase.New("<PASSWORD>")
    End Sub

    <Fact>
    Public Sub ActualizarComparesEachBranchWithTheCloudAndColoursItsRow()
        ' Today's date in the text form the cloud uses for fechaEmision.
        Dim hoy = Today.ToString("yyyy-MM-dd")
        Dim norte = NuevaSucursal(oficina, "NORTE", "DISP-N")
        Ticket(norte, 100D, 16D)
        Ticket(norte, 200D, 32D)
        Dim sur = NuevaSucursal(oficina, "SUR", "DISP-S")
        Ticket(sur, 100D, 16D)
        ' A branch on a port with no server and with no device.
        NuevaSucursal(oficina, "CAIDA", "", "1")
        ' The last connection recorded for each device is shown in the fecha column.
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO dispositivos (dispositivo, nombre, ultimaconexion) VALUES ('DISP-N', 'Norte', '2024-05-02 10:00:00'), ('DISP-S', 'Sur', '2024-05-03 11:00:00')"))
        ' The DISP-X sale belongs to no branch and must not enter any total.
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO ventasacumuladas (dispositivo, fechaEmision, total) VALUES ('DISP-N', '" & hoy & "', 116), ('DISP-N', '" & hoy & "', 232), ('DISP-S', '" & hoy & "', 100), ('DISP-X', '" & hoy & "', 50)"))

        forma = Abre("018_part", oficina)
        ' Rows follow the order in which the branches were registered.
        Assert.Equal({"NORTE", "SUR", "CAIDA"}, Filas(forma).Select(Function(f) f(0)))
        ' Counting starts before the click, so every cell the refresh writes is checked.
        Dim ajenas = CeldasAjenas(Control(forma, "dgv"))
        ' The only modal window the refresh opens is its final message.
        Assert.Equal({"Proceso terminado..."}, Atendiendo(Sub()
                                                            CType(Control(forma, "btnActualizar"), Button).PerformClick()
                                                            Espera(CObj(forma).tr)
                                                        End Sub))
        Dim dgv As DataGridView = Control(forma, "dgv")
        Assert.Equal(0, ajenas())
        ' For NORTE the cloud total is 116 + 232 = 348 and the local total is (100 + 16) + (200 +
        ' 32) = 348. The difference is 0, so the row shows Ok. in LightGreen, and the tickets read
        ' as cloud count, dash, local count: 2-2.
        Assert.Equal({"Ok.", "LightGreen"}, Filas(forma)(0).Skip(1))
        Assert.Equal({348D, 348D, 0D}, {dgv.Rows(0).Cells("ventasNube").Value, dgv.Rows(0).Cells("VentasLocal").Value, dgv.Rows(0).Cells("Diferencia").Value})
        Assert.Equal({"2-2", "2024-05-02 10:00:00"}, {dgv.Rows(0).Cells("numeroTickets").Value, dgv.Rows(0).Cells("fecha").Value})
        ' For SUR the cloud total is 100 against a local 116. The difference of 16 over the local
        ' 116, about 0.138, is rated high.
        Assert.Equal({"Diferencia en ventas alta", "Yellow"}, Filas(forma)(1).Skip(1))
        Assert.Equal(16D / 116D, CDec(dgv.Rows(1).Cells("Diferencia").Value))
        ' CAIDA cannot be reached, so its row shows Error in red with a communication note.
        Assert.Equal({"Error", "Red"}, Filas(forma)(2).Skip(1))
        Assert.Equal("Problema de comunicación", dgv.Rows(2).Cells("Observaciones").Value)
    End Sub

    <Fact>
    Public Sub DoubleClickAnalysesTheSelectedBranchOnly()
        NuevaSucursal(oficina, "SINNUBE", "")
        NuevaSucursal(oficina, "NUEVA", "DISP-NUEVA")
        forma = Abre("018_part", oficina)
        Dim dgv As DataGridView = Control(forma, "dgv")
        ' Selects one row, double-clicks the grid and answers that row's note. OnDoubleClick is
        ' protected, so it is called through reflection on Control.
        Dim analiza = Function(fila As Integer)
                          dgv.ClearSelection()
                          dgv.Rows(fila).Selected = True
                          Dim vistas = Atendiendo(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dgv, {EventArgs.Empty}))
                          Assert.Equal({"Proceso de analisis terminado..."}, vistas)
                          Return dgv.Rows(fila).Cells("Observaciones").Value
                      End Function
        ' A branch with no cloud device is only noted; one whose device the cloud doesn't know keeps its totals, cyan.
        Assert.Equal("Esta sucursal no esta configurada para el uso de la nube", analiza(0))
        ' The branch with no device stays Pendiente and gets no colour.
        Assert.Equal({"Pendiente", ""}, Filas(forma)(0).Skip(1))
        Assert.StartsWith("Error al obtener la ultima conexión: ", analiza(1))
        ' The device the cloud doesn't know keeps zero totals and 0-0 tickets in cyan, and the
        ' form's title names the branch analysed.
        Assert.Equal({"Pendiente", "Cyan"}, Filas(forma)(1).Skip(1))
        Assert.Equal("0-0", dgv.Rows(1).Cells("numeroTickets").Value)
        Assert.Equal("Analizando: NUEVA", forma.Text)
        ' The form's cloud user no longer logs in.
        NuevaCuenta("cuenta@empresa.example", "otra")
        ' Now that the old password is refused, the same row shows a cloud-data warning in orange.
        Assert.StartsWith("Error en datos de la nube: ", analiza(1))
        Assert.Equal({"Advertencia", "Orange"}, Filas(forma)(1).Skip(1))
    End Sub

    <Fact>
    Public Sub ProcesosPushesTheThreeUploadProcessesToTheBranchesNotUpToDate()
        Dim pendiente = NuevaSucursal(oficina, "PEND", "DISP-P")
        Dim aldia = NuevaSucursal(oficina, "ALDIA", "DISP-A")
        Dim sql As New SQLServerTools
        sql.SetConnection(oficina)
        ' A version of 1 marks ALDIA as up to date, so Procesos skips it.
        Assert.Equal("Ok.", sql.SQLExec("UPDATE sucursal SET version = 1 WHERE sucursal = 'ALDIA'"))
        ' This is the head office's new code for the three upload processes, which the push must
        ' copy to the branch.
        Assert.Equal("Ok.", sql.SQLExec("UPDATE formatosdelta SET codigo = 'nuevo.dll' WHERE formato IN ('SALVAVENTASAZURE', 'SUBEFLUJO', 'SUBEKARDEX')"))
        sql.SetConnection(pendiente)
        ' The branch lacks SUBEFLUJO, so the push must add that row and not only update existing
        ' ones.
        Assert.Equal("Ok.", sql.SQLExec("DELETE FROM formatosdelta WHERE formato = 'SUBEFLUJO'"))
        ' This move is already flagged as sent.
        Inserta(pendiente, "movsinv", "articulo", "P1", "statusazure", "Ok.")
        forma = Abre("018_part", oficina)
        CType(Control(forma, "btnProcesos"), Button).PerformClick()
        ' Only the branch that is not up to date is listed.
        Assert.Equal({"PEND"}, Filas(forma).Select(Function(f) f(0)))
        Dim ajenas = CeldasAjenas(Control(forma, "dgv"))
        Espera(CObj(forma).tr1)
        Assert.Equal(0, ajenas())
        Assert.Equal({"Ok.", "LightGreen"}, Filas(forma)(0).Skip(1))
        ' The branch's moves go to the cloud again.
        Assert.True(IsDBNull(Tabla(pendiente, "SELECT statusazure FROM movsinv").Rows(0)(0)))
        ' All three processes now carry the new code, under usuario OPERADOR.
        Assert.Equal({"nuevo.dll", "nuevo.dll", "nuevo.dll"}, Tabla(pendiente, "SELECT codigo FROM formatosdelta WHERE formato IN ('SALVAVENTASAZURE', 'SUBEFLUJO', 'SUBEKARDEX') AND usuario = 'OPERADOR'").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        ' The skipped branch keeps its old code.
        Assert.Equal("006_part.dll", Tabla(aldia, "SELECT codigo FROM formatosdelta WHERE formato = 'SALVAVENTASAZURE'").Rows(0)(0))
        Dim sucursales = Tabla(oficina, "SELECT sucursal, version, dispositivo FROM sucursal ORDER BY sucursal")
        ' The push set PEND's version to 1 and recorded its device from its cfd_datos, while
        ' ALDIA's device stays NULL.
        Assert.Equal({"ALDIA", 1, DBNull.Value}, sucursales.Rows(0).ItemArray)
        Assert.Equal({"PEND", 1, "DISP-P"}, sucursales.Rows(1).ItemArray)
    End Sub

    <Fact>
    Public Sub ProcesosAlsoPushesToABranchWhoseVersionIsStillNull()
        ' The branch whose version was NULL is pushed too, and its version becomes 1.
        Assert.Equal({"NUEVA", 1}, ProcesosConVersionNula("018_part", "version"))
    End Sub

    <Fact>
    Public Sub EachReportButtonShowsItsCloudDataAndSavesItsLayout()
        Dim hoy = Today.ToString("yyyy-MM-dd")
        NuevaSucursal(oficina, "NORTE", "DISP-N")
        ' Cloud tables and rows for every report: moves, cash flow, devices, a transfer with one
        ' line, a sale with one line, and a saved KARDEX layout.
        For Each orden In {"CREATE TABLE movsinvconcentrado (id INTEGER PRIMARY KEY, areadenegocio TEXT, ARTICULO TEXT, tipo_movim TEXT, tipodescripcion TEXT, OPERACION TEXT, F_MOVIM TEXT, CANTIDAD NUMERIC, PRECIO_VTA NUMERIC, EXISTENCIA NUMERIC, usuarionombre TEXT, no_referen NUMERIC)",
                         "INSERT INTO movsinvconcentrado (areadenegocio, ARTICULO, OPERACION, F_MOVIM, CANTIDAD, PRECIO_VTA) VALUES ('A1', 'KX-EN', 'EN', '" & hoy & "', 5, 10), ('A1', 'KX-SA', 'SA', '" & hoy & "', 3, 10), ('A1', 'KX-OTRO', 'SA', '2001-01-01', 1, 1)",
                         "CREATE TABLE flujoconcentrado (areadenegocio TEXT, flujo NUMERIC, fecha TEXT, hora TEXT, moneda TEXT, importe NUMERIC, estacion TEXT, concepto2 TEXT, usuario TEXT)",
                         "INSERT INTO flujoconcentrado (areadenegocio, flujo, fecha, importe, usuario) VALUES ('A1', 77, '" & hoy & "', 150, 'DEPOSITANTE')",
                         "INSERT INTO dispositivos (dispositivo, nombre) VALUES ('DISP-N', 'Norte'), ('DISP-S', 'Sur')",
                         "INSERT INTO traspasos (id, sucursalOrigen, sucursal, f_emision) VALUES (1, 'DISP-N', 'DISP-S', " & Today.ToString("yyyyMMdd") & ")",
                         "INSERT INTO partidastraspasos (idTraspaso, articulo, cantidad) VALUES (1, 'TR-ART', 4)",
                         "INSERT INTO ventasacumuladas (rfc, guid, dispositivo, fechaEmision, total, impuesto) VALUES ('R', 'G1', 'DISP-N', '" & hoy & "', 116, 16)",
                         "INSERT INTO partidasacumuladas (rfc, guid, sku, descripcion, impuesto) VALUES ('R', 'G1', 'VT-SKU', 'Agua', 16)",
                         "INSERT INTO reportes (reporte, descripcion, codigo) VALUES ('KARDEX', 'KARDEX DETALLADO', 'Titulo: Kardex')"}
            Assert.Equal("Ok.", nube.SQLExec(orden))
        Next
        forma = Abre("018_part", oficina)
        Dim reporte = Function(boton As String)
                          ' Each click opens report windows, and their captured text is joined
                          ' into one string.
                          Return String.Join(vbLf, Atendiendo(Sub() CType(Control(forma, boton), Button).PerformClick()))
                      End Function
        Dim kardex = reporte("btnKardex")
        ' The entry shows quantity 5 and amount 5 × 10 = 50.
        Assert.Contains("A1 | KX-EN |  |  | 90021 | ENTRADAS DE INVENTARIO | " & hoy & " | 5 | 50", kardex)
        ' A SA move is shown negative: −3, and −3 × 10 = −30.
        Assert.Contains("KX-SA |  |  | 90020 | SALIDAS DE INVENTARIO | " & hoy & " | -3 | -30", kardex)
        ' The move dated outside today is left out.
        Assert.DoesNotContain("KX-OTRO", kardex)
        Assert.Contains("150 | 0 | 0 | 0 | 0 | 0 |  |  |  | DEPOSITANTE", reporte("btnFlujo"))
        Assert.Contains("TR-ART", reporte("btnTransferecias"))
        ' The transfers report writes the devices' names from dispositivos into the cloud
        ' traspasos row.
        Assert.Equal({"Norte", "Sur"}, nube.SQLSelectAsDataTable("SELECT sucursalOrigenNombre, sucursalDestinoNombre FROM traspasos").Rows(0).ItemArray)
        Assert.Contains("NORTE | ", reporte("btnStatus"))
        Assert.Contains("VT-SKU", reporte("btnVentas"))
        ' Carriage returns are removed so that layouts compare equal whatever line endings were
        ' saved.
        Dim guardados = nube.SQLSelectAsDataTable("SELECT reporte, codigo FROM reportes ORDER BY reporte").Rows.Cast(Of DataRow).ToDictionary(Function(r) "" & r(0), Function(r) Replace("" & r(1), vbCr, ""))
        ' One layout is saved per report button, five in all.
        Assert.Equal({"KARDEX", "PDV Deposito", "STATUS", "TRANSFER", "VENTASDETALLADO"}, guardados.Keys)
        ' The existing KARDEX layout keeps its title line and gains the data line after it.
        Assert.StartsWith("Titulo: Kardex" & vbLf & "Datos: Agencia_ID, Producto_ID, MotivoMovimiento_ID", guardados("KARDEX"))
        Assert.Equal("Datos: Sucursal, rango, fechaAnalisis, fecha, nombre, ventasNube, VentasLocal, Diferencia, numeroTickets, Estado, Observaciones", guardados("STATUS"))
        Assert.StartsWith("Datos: rfc, guid, dispositivo, venta", guardados("VENTASDETALLADO"))
    End Sub

    <Fact>
    Public Sub KardexAndStatusCreateTheReportsTableOfANewAccount()
        ' Runs the shared new-account check on part 018.
        ReportesDeCuentaNueva("018_part")
    End Sub
End Class
