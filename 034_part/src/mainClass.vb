' Lists a cloud account's branch devices in a grid, sends SQL text typed by the user to each
' device through a bridge, and polls on a background thread for each device's reply. Main reads
' the account from cfd_datos, fills the grid and starts revisaResultados. The button calls
' enviaSQL, which rebuilds the grid and sets a fresh GuidMensaje. The poller stays idle while
' GuidMensaje is empty; afterwards it asks for each row's reply with the key enviaSQL used, the
' trimmed Sucursal value, a hyphen and the GUID. A row turns light green once its reply is "Ok."
' and is then skipped.
Imports System.Threading
Imports System.Windows.Forms
Imports SQLCloud
Imports System.Xml
Imports System
Imports System.Drawing
Imports System.Data

Public Class MainClass

    Public sqlite As New SQLCloud.SQLCloud
    ''' <summary>
    ''' Empty until the first send. Each send replaces it, so the poller only asks for replies to
    ''' the latest query.
    ''' </summary>
    Public GuidMensaje As String = ""
    Public ConnectionString As String = ""
    Public sql As New SQLServerTools
    Public AppPath As String = ""
    ''' <summary>
    ''' Together with the next two fields, filled from the first cfd_datos row; CuentaNube is the
    ''' account passed to every bridge call.
    ''' </summary>
    Public CuentaNube As String = ""
    Public UsuarioNube As String = ""
    Public PasswordNube As String = ""
    Public DataCollect As System.Data.DataTable
    ''' <summary>
    ''' Polling thread started in Main and aborted when the form closes.
    ''' </summary>
    Public tr As System.Threading.Thread


    Public Sub Main()
        Try
            'Outgoing query facility 
            InitializeComponent()

            llenaGridSucursales()

            ''Connection with database
            sql.SetConnection(ConnectionString)

            ''confirm the data account for cloud connection
            Dim t As Object
            ' Only the first row is used; with no rows Main returns before the poller starts or
            ' the form is shown.
            t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
            If t.Rows.Count = 0 Then
                Console.WriteLine("No se han colocado datos de la cuenta de la nube")
                Exit Sub
            End If

            ''asign accounts on global variables
            CuentaNube = t.Rows(0)("rfcAzure")
            UsuarioNube = t.Rows(0)("usuarioAzure")
            PasswordNube = t.Rows(0)("passwordAzure")

            Me.dtpInicial.Value = Now
            Me.dtpFinal.Value = Now


            ''capture information
            tr = New Threading.Thread(AddressOf revisaResultados)
            tr.Start()


            ''show forms interface
            Me.Show()

        Catch ex As Exception
            Console.WriteLine("Solicitud de query: " & ex.ToString)
        End Try

    End Sub


    Private Sub MainClass_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ''ends thread for verification of information 
        tr.Abort()

    End Sub


    Private Sub btnEjecutar_Click(sender As System.Object, e As System.EventArgs) Handles btnEjecutar.Click
        Try
            enviaSQL()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub



    Sub revisaResultados()
        Dim g As New SQLCloud.GlobalFunctions

        ' Never ends on its own; only the Abort in MainClass_FormClosed stops it.
        While (True)
            Dim b As New SQLCloud.bridge
            Dim c As Integer = 0

            If (String.IsNullOrEmpty(GuidMensaje)) Then
                ' Checks again every 15 seconds until a query has been sent.
                Thread.Sleep(15000)
            Else
                ''reads information collected by each defined unit
                ' The pass runs on the form's thread, so Ejecutar cannot rebuild the grid while its
                ' rows are walked and coloured.
                dgv1.Invoke(Sub()
                For Each row As DataGridViewRow In dgv1.Rows
                    ' Green rows have already answered and are not requested again; red or
                    ' uncoloured rows are retried on every pass.
                    If (row.Cells("Sucursal").Style.BackColor <> Color.LightGreen) Then

                        c = c + 1

                        Try
                            Console.WriteLine(CuentaNube, row.Cells("Sucursal").Value.ToString.Trim & "-" & GuidMensaje)
                            Dim resp = b.downloadBridgeResponce(CuentaNube, row.Cells("Sucursal").Value.ToString.Trim & "-" & GuidMensaje)
                            ' Only the exact text "Ok." counts as success. Any other reply, or an
                            ' exception, colours the row red and adds one to intentos as read
                            ' through Val2.
                            If (resp = "Ok.") Then
                                For Each cel As DataGridViewCell In row.Cells
                                    cel.Style.BackColor = Color.LightGreen
                                Next
                                Console.WriteLine("Respuesta: " & b.Responce)
                            Else
                                Console.WriteLine("S:" & resp)
                                For Each cel As DataGridViewCell In row.Cells
                                    cel.Style.BackColor = Color.Red
                                Next
                                row.Cells("intentos").Value = g.Val2(row.Cells("intentos").Value) + 1
                            End If
                        Catch ex As Exception
                            For Each cel As DataGridViewCell In row.Cells
                                cel.Style.BackColor = Color.Red
                            Next
                            row.Cells("intentos").Value = g.Val2(row.Cells("intentos").Value) + 1
                            Console.WriteLine("Error al bajar respuesta: " & ex.ToString)
                        End Try
                    End If
                Next
                End Sub)
                ' Waits 5 seconds between passes once a query is out.
                Thread.Sleep(5000)
            End If
        End While
    End Sub


    Sub enviaSQL()
        ''Restore cels status
        llenaGridSucursales()

        ''Create guid message for server and every unit
        GuidMensaje = Guid.NewGuid.ToString


        Dim b As New SQLCloud.bridge(CuentaNube, GuidMensaje)

        ''sends query to every unit
        For Each row As DataGridViewRow In dgv1.Rows
            Console.WriteLine("Cuenta: " & CuentaNube)
            ' For device "A1" the key is "A1-" followed by the GUID, and the payload is the query
            ' text prefixed with "SQL:".
            Console.WriteLine("Estado de solicitud de query:" & b.insertBridge(CuentaNube, row.Cells("Sucursal").Value.ToString.Trim & "-" & GuidMensaje, "SQL:" & txtSQL.Text))
        Next

    End Sub

    Sub llenaGridSucursales()
        ''format grid interface to get answers from every point
        formateaGridSucursales()

        ' With no account row, the grid keeps only its empty columns.
        Dim t As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
        If t.Rows.Count = 0 Then
            Exit Sub
        End If


        ' A new instance replaces the previous one on each refill. A non-empty errorMensaje after
        ' start is shown, logged, and leaves the grid empty.
        sqlite = New SQLCloud.SQLCloud()
        sqlite.StartSQLCloud(t.Rows(0)("usuarioAzure"), t.Rows(0)("passwordazure"))
        If (Not String.IsNullOrEmpty(sqlite.errorMensaje())) Then
            MsgBox("Error en servicio: " & sqlite.errorMensaje(), MsgBoxStyle.Exclamation)
            logErrorFile("Error en servicio: " & sqlite.errorMensaje())
            Exit Sub
        End If

        Dim resp As String
        Dim dI As New SQLCloud.dispositivo
        ''collects information about every point related to account
        resp = dI.obtenerdispositivos(t.Rows(0)("rfcAzure"), 100)
        If (resp.StartsWith("Error")) Then
            Console.WriteLine(resp)
            logErrorFile(resp)
            Exit Sub
        End If
        Dim xmlEstado As New XmlDocument
        ' With no resolver, external references in the returned XML are not fetched.
        xmlEstado.XmlResolver = Nothing
        xmlEstado.LoadXml(resp)
        ' Each dispositivo under the root dispositivo element adds a row: guiddispositivo into
        ' Sucursal, Nombre into nombre, ultimaconexion into fecha; intentos stays empty. A missing
        ' attribute throws.
        For Each nodeEstado As XmlNode In xmlEstado.SelectNodes("dispositivo/dispositivo")
            Console.WriteLine(nodeEstado.Attributes("guiddispositivo").InnerText.Trim)
            Me.dgv1.Rows.Add(nodeEstado.Attributes("guiddispositivo").InnerText.Trim, nodeEstado.Attributes("Nombre").InnerText.Trim, nodeEstado.Attributes("ultimaconexion").InnerText.Trim)
        Next

    End Sub

    Public Sub logErrorFile(sData As String)
        sData = sData & vbCrLf
        Dim tstrFileName As Object
        Dim sqlTools As New SQLCloudTools

        ' One file per day, named Log plus the yyyyMMdd date, under AppPath\interface.
        tstrFileName = String.Format("{0}\Log{1:yyyyMMdd}.txt", AppPath & "\interface", Now)
        Try
            ' Write failures are swallowed; the text still reaches the console below.
            System.IO.File.AppendAllText(tstrFileName, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

    ''' <summary>
    ''' Clearing rows and columns resets colours and intentos for a new send. Other methods look up
    ''' the column names Sucursal and intentos.
    ''' </summary>
    Sub formateaGridSucursales()
        dgv1.Rows.Clear()
        dgv1.Columns.Clear()

        dgv1.AllowUserToAddRows = False
        dgv1.AllowUserToDeleteRows = False
        Dim n As Integer = dgv1.Columns.Add("Sucursal", "Sucursal")
        dgv1.Columns(n).Width = 50
        n = dgv1.Columns.Add("nombre", "Nombre de la sucursal")
        dgv1.Columns(n).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        n = dgv1.Columns.Add("fecha", "Ultima fecha conexión")
        dgv1.Columns(n).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells

        n = dgv1.Columns.Add("intentos", "Intentos")
        dgv1.Columns(n).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        dgv1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgv1.MultiSelect = True
    End Sub

End Class
