Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.IO
Imports TiempoAire.PagoServicios

''' <summary>
''' Windows form that reads a point-of-sale ID and PIN from the first two lines of the file given by
''' the caller, then shows the balance that the PagosServicios service returns for them. If no ID is
''' found, it writes a message into the parent object's Respuesta and closes. The accept button asks
''' the service for deposits between the two picked dates and shows them in the grid. Cancel and
''' Escape store a cancellation message in Respuesta and close, while the remaining handlers only
''' recolour the buttons or paint the background.
''' </summary>
Public Class frmConsultaDepositosServicios

    Private ParentObject As Servicios
    Dim PagosWS As New PagosServicios
    ''' <summary>
    ''' IDPOS and Pin are filled by BuscaIDPOS; an empty IDPOS means the lookup failed.
    ''' </summary>
    Dim IDPOS As String = ""
    Dim Pin As String = ""
    Dim ArchivoDLL As String = ""

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal PO As Servicios, ByVal sArchivoDLL As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ParentObject = PO
        ArchivoDLL = sArchivoDLL
    End Sub

    Private Sub ConsultaDepositos_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' This must run before anything else, because the check below and both service calls use
        ' the values it sets.
        BuscaIDPOS()
        If IDPOS = "" Then
            ParentObject.Respuesta = "No puede hacer uso de esta funcionalidad, su punto de venta debe estar registrado"
            Me.Close()
            Exit Sub
        End If

        Try
            txtSaldo.Text = FormatCurrency(PagosWS.SaldosServicios(IDPOS, Pin))
        Catch ex As Exception
            ' A failed balance call only shows this message, so the form stays open and the
            ' deposit query can still be used.
            MyMessage("No es posible acceder al servicio, intente mas tarde o vefique su conexion a internet.", 4, "Error en conexión")
            Exit Sub
        End Try

    End Sub

    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaint(e)

        Dim Form_rectangle As Rectangle = New Rectangle(New Point(0, 0), Me.ClientSize)

        ' A minimized form has a zero-size client area, and a gradient brush cannot be built over
        ' an empty rectangle, so painting stops here.
        If Form_rectangle.Height = 0 Or Form_rectangle.Width = 0 Then Exit Sub
        Dim brush As LinearGradientBrush = New LinearGradientBrush(Form_rectangle, Color.DodgerBlue, Color.LightBlue, LinearGradientMode.Vertical)
        e.Graphics.FillRegion(brush, New Region(Form_rectangle))

    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click

        ' .Date drops the time, so a picker showing 3:45 PM sends midnight of that same day.
        dgvRecargas.DataSource = PagosWS.ConsultaDespositos(IDPOS, dtpFInicial.Value.Date, dtpFFinal.Value.Date)
        ' The returned data must hold a table named "Depositos" for the grid to show rows.
        dgvRecargas.DataMember = "Depositos"

        dgvRecargas.AutoResizeColumns()

    End Sub

    Private Sub cmdAceptar_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdAceptar.MouseDown
        cmdAceptar.BackColor = Color.SkyBlue
    End Sub

    Private Sub cmdAceptar_MouseEnter(sender As Object, e As EventArgs) Handles cmdAceptar.MouseEnter
        cmdAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdAceptar_MouseLeave(sender As Object, e As EventArgs) Handles cmdAceptar.MouseLeave
        cmdAceptar.BackColor = Color.White
    End Sub

    Private Sub cmdAceptar_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdAceptar.MouseUp
        cmdAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdCancelar_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdCancelar.MouseDown
        cmdCancelar.BackColor = Color.SkyBlue
    End Sub

    Private Sub cmdCancelar_MouseEnter(sender As Object, e As EventArgs) Handles cmdCancelar.MouseEnter
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdCancelar_MouseLeave(sender As Object, e As EventArgs) Handles cmdCancelar.MouseLeave
        cmdCancelar.BackColor = Color.White
    End Sub

    Private Sub cmdCancelar_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdCancelar.MouseUp
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        ParentObject.Respuesta = "Operación cancelada por el usuario"
        Me.Close()
    End Sub

    Private Sub Form1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Close form on Escape key
        If e.KeyChar = Chr(Keys.Escape) Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
            Me.Close()
        End If
    End Sub

    Private Sub BuscaIDPOS()

        Dim fs As StreamReader
        Dim Linea As String = ""

        Dim NumerodeLinea As Integer = 0
        Try
            fs = New StreamReader(ArchivoDLL)
            Do
                NumerodeLinea += 1
                Linea = fs.ReadLine
                Select Case NumerodeLinea
                    Case 1
                        IDPOS = Desencripta(Linea, 777)
                    Case 2
                        Pin = Desencripta(Linea, 777)
                        Linea = Nothing
                End Select

            Loop Until Linea Is Nothing

            fs.Close()
        Catch ex As Exception
            ' Any exception, including a missing file, leaves IDPOS empty, and the Load handler
            ' then closes the form.
            IDPOS = ""
        End Try
    End Sub

End Class
