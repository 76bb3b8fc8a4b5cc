Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms


''' <summary>
''' Form that shows a point of sale's balance and lists its top-ups for a chosen date range through
''' the TiempoAire.Tae service. On load it reads the IDPOS and Pin from the file passed to the
''' constructor, closes itself if no IDPOS was found, and otherwise queries the balance with a 5
''' second timeout. The Aceptar button binds the service's result for the two date pickers to the
''' grid. Cancelling by button or Escape, or an unregistered point of sale, leaves a message in
''' ParentObject.Respuesta before closing.
''' </summary>
Public Class frmConsultaMovimientos

    Private ParentObject As Servicios
    Private servicioTae As New TiempoAire.Tae.TiempoAire
    Private IDPOS As String = ""
    Private Pin As String = ""
    Private ArchivoDLL As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' PO receives result text through Respuesta, and sArchivoDLL is the path BuscaIDPOS reads the
    ''' encrypted IDPOS and Pin from.
    ''' </summary>
    Public Sub New(ByVal PO As Servicios, ByVal sArchivoDLL As String)
        InitializeComponent()
        ParentObject = PO
        ArchivoDLL = sArchivoDLL
    End Sub


    Private Sub ConsultaMovimientos_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Must run first, because the balance query and the grid query both use the IDPOS and Pin
        ' it fills.
        Call BuscaIDPOS()

        ' BuscaIDPOS leaves IDPOS empty when the file can't be read, so the caller gets this text
        ' through Respuesta instead of a dialog.
        If (IDPOS = "") Then
            ParentObject.Respuesta = "No puede hacer uso de esta funcionalidad, su punto de venta debe estar registrado"
            Me.Close()
            Exit Sub
        End If

        Try

            servicioTae.Timeout = 5000

            ' Pin is converted to Integer for the call, and the balance is shown in the system
            ' currency format, e.g. 150.5 becomes $150.50 under a dollar-sign locale.
            txtSaldo.Text = FormatCurrency(servicioTae.ConsultaSaldo(IDPOS, CInt(Pin)))
        Catch ex As Exception

            ' Any failure here, including a timeout or a Pin that CInt can't convert, shows this
            ' dialog but leaves the form open.
            Funciones.MyMessage("No es posible acceder al servicio, intente mas tarde o vefique su conexion a internet.", 4, "Error en conexión")

        End Try

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim rectGradient As Rectangle = New Rectangle(New Point(0, 0), Me.ClientSize)

        ' A zero-sized client area, as when minimized, would make the LinearGradientBrush
        ' constructor throw, so painting stops here.
        If rectGradient.Height = 0 Or rectGradient.Width = 0 Then Exit Sub
        Dim gBrush As LinearGradientBrush = New LinearGradientBrush(rectGradient, Color.DodgerBlue, Color.LightBlue, LinearGradientMode.Vertical)

        e.Graphics.FillRegion(gBrush, New Region(rectGradient))
    End Sub


    Private Sub cmdAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        ' The dates are cut to midnight, e.g. 10:45 on a picker is sent as 00:00 of that day, and
        ' the grid then shows the table named Recargas from the result.
        dgvRecargas.DataSource = servicioTae.ConsultaRecargas(IDPOS, dtpFInicial.Value.Date, dtpFFinal.Value.Date)
        dgvRecargas.DataMember = "Recargas"
        dgvRecargas.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' Both buttons use the same scheme: SkyBlue while pressed, LightBlue while hovered or after
    ''' release, White once the pointer leaves.
    ''' </summary>
    Private Sub cmdAceptar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdAceptar.MouseDown
        cmdAceptar.BackColor = Color.SkyBlue
    End Sub

    Private Sub cmdAceptar_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAceptar.MouseEnter
        cmdAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdAceptar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAceptar.MouseLeave
        cmdAceptar.BackColor = Color.White
    End Sub

    Private Sub cmdAceptar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdAceptar.MouseUp
        cmdAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdCancelar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdCancelar.MouseDown
        cmdCancelar.BackColor = Color.SkyBlue
    End Sub

    Private Sub cmdCancelar_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.MouseEnter
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdCancelar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.MouseLeave
        cmdCancelar.BackColor = Color.White
    End Sub

    Private Sub cmdCancelar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdCancelar.MouseUp
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As System.EventArgs) Handles cmdCancelar.Click
        ParentObject.Respuesta = "Operación cancelada por el usuario"
        Me.Close()
    End Sub

    ''' <summary>
    ''' Escape reports the same Respuesta text as the Cancelar button.
    ''' </summary>
    Private Sub Form1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The first line of the file is decrypted into IDPOS and the second into Pin, both with the
    ''' argument 777.
    ''' </summary>
    Private Sub BuscaIDPOS()
        Try
            Dim srArchivo As New IO.StreamReader(ArchivoDLL)
            Dim linea As String = ""
            Dim cont As Integer = 0

            ' Setting linea to Nothing after the second line ends the loop, so any later lines are
            ' never read.
            Do
                cont = cont + 1
                linea = srArchivo.ReadLine()

                Select Case cont
                    Case 1
                        IDPOS = Funciones.Desencripta(linea, 777)
                    Case 2
                        Pin = Funciones.Desencripta(linea, 777)
                        linea = Nothing
                End Select

            Loop While Not linea Is Nothing
            srArchivo.Close()

        Catch ex As Exception

            ' Any read or decryption error clears IDPOS so the Load handler closes the form, and
            ' Pin keeps whatever it already holds.
            IDPOS = ""

        End Try

    End Sub

End Class
