Imports System.Drawing.Drawing2D
Public Class frmConsultaMovimientosServicios

    ''' <summary>
    ''' Only the two-argument constructor sets ParentObject; the Load, cancel and Escape paths all
    ''' write their outcome message to its Respuesta property before closing.
    ''' </summary>
    Dim ParentObject As Servicios
    Dim PagosWS As New PagoServicios.PagosServicios
    Dim IDPOS As String = ""
    Dim Pin As String = ""
    ''' <summary>
    ''' ArchivoDLL is the path of a text file whose first two lines hold the encrypted point-of-sale
    ''' ID and PIN that BuscaIDPOS reads.
    ''' </summary>
    Dim ArchivoDLL As String = ""

    Public Sub New()
        ' Esta llamada es requerida por el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Public Sub New(ByVal PO As Servicios, ByVal sArchivoDLL As String)
        ' Esta llamada es requerida por el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ParentObject = PO
        ArchivoDLL = sArchivoDLL
    End Sub
    Private Sub ConsultaMovimientos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' BuscaIDPOS must run first, because both the registration check and the balance query use
        ' the IDPOS and Pin it fills.
        BuscaIDPOS()

        ' BuscaIDPOS leaves IDPOS empty when reading the file throws, so a missing or unreadable
        ' file ends here with a message for the caller.
        If IDPOS = "" Then
            ParentObject.Respuesta = "No puede hacer uso de esta funcionalidad, su punto de venta debe estar registrado"
            Me.Close()
            Exit Sub
        End If
        Try

            ' Timeout is in milliseconds, so 5 * 1000 gives the web-service call five seconds
            ' before it throws into the catch below.
            PagosWS.Timeout = 5 * 1000

            txtSaldo.Text = FormatCurrency(PagosWS.SaldosServicios(IDPOS, Pin))
        Catch ex As Exception
            MyMessage("No es posible acceder al servicio, intente mas tarde o vefique su conexion a internet.", Funciones.Mensajes.Error, "Error en conexión")
            ' On a connection failure the form stays open and the balance box stays empty.
            Exit Sub
        End Try


    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' Create a rectangle that represents the form's client rectangle.
        Dim rect As New Rectangle(New Point(0, 0), Me.ClientSize)
        ' A minimized form has a zero-size client area, and LinearGradientBrush throws on an empty
        ' rectangle, so painting stops here.
        If rect.Height = 0 Or rect.Width = 0 Then Return
        ' Create a gradient brush that gradually changes from dodger blue to light blue.
        Dim brush As New LinearGradientBrush(rect, Color.DodgerBlue, Color.LightBlue, LinearGradientMode.Vertical)

        ' Fill the region with the gradient brush.
        e.Graphics.FillRegion(brush, New Region(rect))

    End Sub
    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        ' Date sets both bounds to midnight, dropping the time of day the pickers hold.
        dgvRecargas.DataSource = PagosWS.ConsultaOperaciones(IDPOS, dtpFInicial.Value.Date, dtpFFinal.Value.Date)
        ' DataMember picks the "Recargas" table from the returned data, so rows appear only if the
        ' result holds a member with that name.
        dgvRecargas.DataMember = "Recargas"
        dgvRecargas.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' The mouse handlers for both buttons give press feedback: white at rest, light blue on hover
    ''' and on release, and sky blue while pressed.
    ''' </summary>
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
        ' Respuesta is set before Close so the caller can read why the form ended.
        ParentObject.Respuesta = "Operación cancelada por el usuario"
        Me.Close()
    End Sub

    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' KeyPreview lets the form see Escape before the focused control does.
        If e.KeyChar = ChrW(Keys.Escape) Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
            Me.Close()
        End If
    End Sub
    Private Sub BuscaIDPOS()
        Try
            Dim objReader As New System.IO.StreamReader(ArchivoDLL)
            Dim sLine As String = ""
            Dim iRenglon As Integer = 0
            Do
                iRenglon = iRenglon + 1
                sLine = objReader.ReadLine()
                Select Case iRenglon
                    Case 1
                        IDPOS = Desencripta(sLine, 777)
                    Case 2
                        Pin = Desencripta(sLine, 777)
                        sLine = Nothing
                End Select
            Loop Until sLine Is Nothing
            objReader.Close()
        Catch ex As Exception
            ' A failure while opening, reading or decrypting resets IDPOS to empty. The Load
            ' handler then treats the point of sale as unregistered.
            IDPOS = ""
            Exit Sub
        End Try

    End Sub
End Class
