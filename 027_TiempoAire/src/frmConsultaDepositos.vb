Imports System.IO
Imports System.Drawing.Drawing2D

Public Class frmConsultaDepositos

    ''' <summary>
    ''' Receives the Respuesta text that tells the caller why the form closed. Only the two-argument
    ''' constructor assigns it.
    ''' </summary>
    Dim ParentObject As Servicios

    Dim servicioTae As New TiempoAire.Tae.TiempoAire
    ''' <summary>
    ''' Filled by BuscaIDPOS from the first line of ArchivoDLL. An empty value makes the Load
    ''' handler close the form as unregistered.
    ''' </summary>
    Dim IDPOS As String = ""
    Dim Pin As String = ""
    ''' <summary>
    ''' Path of the file that BuscaIDPOS reads for IDPOS and Pin.
    ''' </summary>
    Dim ArchivoDLL As String = ""

    Sub New()
        InitializeComponent()

    End Sub

    Sub New(ByVal PO As Servicios, ByVal sArchivoDLL As String)
        InitializeComponent()

        ParentObject = PO
        ArchivoDLL = sArchivoDLL

    End Sub

    Private Sub ConsultaDepositos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Must run before any service call, because both the balance and the deposit queries use
        ' IDPOS.
        Call BuscaIDPOS()

        If IDPOS = "" Then
            ParentObject.Respuesta = "No puede hacer uso de esta funcionalidad, su punto de venta debe estar registrado"
            Me.Close()
            Exit Sub
        End If

        Try
            ' The balance is shown in the current culture's currency format. If the call fails,
            ' the form stays open and txtSaldo stays blank.
            txtSaldo.Text = FormatCurrency(servicioTae.ConsultaSaldo(IDPOS, Pin))

        Catch ex As Exception

            Call MyMessage("No es posible acceder al servicio, intente mas tarde o vefique su conexion a internet.", 4, "Error en conexión")
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        'dibuja el gradiente
        Dim rectangulo As New Rectangle(New Point(0, 0), ClientSize)
        ' LinearGradientBrush throws on an empty rectangle, which happens when the form is
        ' minimized.
        If rectangulo.Height = 0 Or rectangulo.Width = 0 Then
            Return
        End If

        Dim degradado As New LinearGradientBrush(rectangulo, Color.DodgerBlue, Color.LightBlue, _
        LinearGradientMode.Vertical)
        e.Graphics.FillRegion(degradado, New Region(rectangulo))
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        ' Value.Date drops the time of day, so the query covers whole calendar days from the start
        ' date through the end date.
        dgvRecargas.DataSource = servicioTae.ConsultaDespositos(IDPOS, dtpFInicial.Value.Date, dtpFFinal.Value.Date)
        ' The returned source must hold a member named "Depositos" for the grid to bind.
        dgvRecargas.DataMember = "Depositos"
        dgvRecargas.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' The four handlers below give a hover/press cycle: enter LightBlue, down SkyBlue, up
    ''' LightBlue, leave White.
    ''' </summary>
    Private Sub cmdAceptar_MouseDown( _
        ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles cmdAceptar.MouseDown

        cmdAceptar.BackColor = Color.SkyBlue

    End Sub

    Private Sub cmdAceptar_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdAceptar.MouseEnter

        cmdAceptar.BackColor = Color.LightBlue

    End Sub

    Private Sub cmdAceptar_MouseLeave( _
        ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdAceptar.MouseLeave

        cmdAceptar.BackColor = Color.White

    End Sub

    Private Sub cmdAceptar_MouseUp( _
        ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles cmdAceptar.MouseUp

        cmdAceptar.BackColor = Color.LightBlue

    End Sub

    ''' <summary>
    ''' These handlers mirror the cmdAceptar color cycle on the cancel button.
    ''' </summary>
    Private Sub cmdCancelar_MouseDown( _
        ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles cmdCancelar.MouseDown

        cmdCancelar.BackColor = Color.SkyBlue

    End Sub

    Private Sub cmdCancelar_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdCancelar.MouseEnter

        cmdCancelar.BackColor = Color.LightBlue

    End Sub

    Private Sub cmdCancelar_MouseLeave( _
        ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdCancelar.MouseLeave

        cmdCancelar.BackColor = Color.White
    End Sub

    Private Sub cmdCancelar_MouseUp( _
        ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles cmdCancelar.MouseUp

        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click

        ' Gives the caller a reason, so a user cancel can be told apart from a registration
        ' failure.
        ParentObject.Respuesta = "Operación cancelada por el usuario"
        Me.Close()
    End Sub

    Private Sub Form1_KeyPress( _
        ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress

        ' Pressing Escape takes the same path as cmdCancelar.
        If e.KeyChar = Chr(Keys.Escape) Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Reads ArchivoDLL line by line. The first line goes through Funciones.Desencripta into IDPOS,
    ''' and the second into Pin.
    ''' </summary>
    Private Sub BuscaIDPOS()

        Try
            Dim cadena As String

            Dim miStreamReader = New StreamReader(ArchivoDLL)
            cadena = ""
            Dim NumIteraciones As Integer = 0
            Do
                NumIteraciones = NumIteraciones + 1
                cadena = miStreamReader.ReadLine
                Select Case NumIteraciones
                    Case 1
                        IDPOS = Funciones.Desencripta(cadena, 777)
                    Case 2
                        Pin = Funciones.Desencripta(cadena, 777)
                        ' Clearing cadena ends the loop after the second line, so any further
                        ' lines in the file are never read.
                        cadena = Nothing
                End Select
            Loop Until cadena Is Nothing
            miStreamReader.Close()

        Catch ex As Exception
            ' Any failure, such as a missing file, leaves IDPOS empty so Load refuses access. Pin
            ' keeps whatever value it already had.
            IDPOS = ""
        End Try

    End Sub


End Class
