' Lets a point-of-sale user report a bank deposit or transfer so the balance can be activated
' later. The constructor that takes a Servicios parent and a file path reads the stored POS id,
' PIN, name and email from that file. Loading fills the bank list from the TiempoAire service, and
' each bank change reloads that bank's accounts. Accept validates the capture, sends it through
' RepDeposito and closes the form on success or failure. Cancel and Escape write a cancellation
' text to the parent's Respuesta before closing.
Imports System.IO
Public Class frmDepositos
    Dim servicioTae As New Tae.TiempoAire
    Public sIdPOS As String = ""
    Public sPIN As String = ""
    Dim Nombre As String = ""
    Dim Correo As String = ""
    Public ParentObject As Servicios
    Public sArchivoDLL As String

    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    ''' <summary>
    ''' ParentObject is only assigned here, and both cancel paths write to it. BuscaIDPOS runs last
    ''' because it needs sArchivoDLL and the designer controls already created.
    ''' </summary>
    Public Sub New(PO As Servicios, ArchivoDLL As String)
        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ParentObject = PO
        sArchivoDLL = ArchivoDLL
        BuscaIDPOS()
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim r As Rectangle = New Rectangle(New Point(0, 0), Me.ClientSize)
        ' A zero-size client area, as when the form is minimized, is skipped because a
        ' LinearGradientBrush cannot be built from an empty rectangle.
        If r.Height = 0 Or r.Width = 0 Then
            Return
        End If
        Dim linearBrush As New System.Drawing.Drawing2D.LinearGradientBrush(r, Color.DodgerBlue, Color.LightBlue, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        e.Graphics.FillRegion(linearBrush, New Region(r))
    End Sub

    Private Sub Depositos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Only the first table of the bank query is used, and each row's "banco" column becomes
        ' one list entry.
        Dim dt As DataTable = servicioTae.ConsultaBanco().Tables(0)
        For Each drow As Object In dt.Rows
            cbBancos.Items.Add(drow("banco"))
        Next
        txtIdPOS.Text = sIdPOS
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        Dim dmonto As Double = 0.0

        Dim smsg As String = ""

        ' Disabling the button stops a second click from sending the report twice. It is
        ' re-enabled only when validation fails, because every other path closes the form.
        Me.cmdAceptar.Enabled = False

        If Not ValidaCaptura() Then
            Me.cmdAceptar.Enabled = True
            Exit Sub
        End If

        ' The text is converted implicitly to Double; ValidaCaptura has already ensured it is
        ' numeric and above zero, so "150.50" becomes 150.5.
        dmonto = txtMonto.Text
        smsg = servicioTae.RepDeposito(sIdPOS, sPIN, dmonto, cbBancos.Text.Trim(), cbCuentas.Text.Trim(), txtReferencia.Text.Trim(), txtMensaje.Text.Trim(), dtFecha.Value)
        ' Only the exact reply "Ok." counts as success. Any other reply is appended to the error
        ' message shown.
        If smsg = "Ok." Then
            Funciones.MyMessage("Reporte exitoso, debe esperar a que se active su saldo", 1, "Mensaje")
            Me.Close()
        Else
            Funciones.MyMessage("Error al enviar reporte " & smsg, 4, "Error")
            Me.Close()
        End If

    End Sub
    ''' <summary>
    ''' Checks run in the order bank, reference, amount, and stop at the first failure, focusing
    ''' that control. Account and message are never required.
    ''' </summary>
    Private Function ValidaCaptura() As Boolean
        If String.IsNullOrEmpty(cbBancos.Text) Then
            cbBancos.Focus()
            Funciones.MyMessage("Debe teclear el banco donde se realizo el deposito o transferencia", 1, "")
            Return False
        End If
        If String.IsNullOrEmpty(txtReferencia.Text) Then
            txtReferencia.Focus()
            Funciones.MyMessage("Debe teclear la referencia del deposito o transferencia", 1, "")
            Return False
        End If
        If String.IsNullOrEmpty(txtMonto.Text) Then
            Funciones.MyMessage("Debe teclear el importe del deposito", 1, "")
            txtMonto.Focus()
            Return False
        End If
        ' OrElse skips the comparison when the text is not numeric: "abc" fails on IsNumeric,
        ' while "0" and "-5" fail on the comparison.
        If Not IsNumeric(txtMonto.Text) OrElse txtMonto.Text <= 0 Then
            txtMonto.Focus()
            Funciones.MyMessage("El monto no puede ser menor o igual a 0", 1, "")
            Return False
        End If

        Return True


    End Function
    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        ParentObject.Respuesta = "Operación cancelada por el usuario"
        Me.Close()
    End Sub

    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        If (e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape)) Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Lines are taken by position: the first is the POS id, the second the PIN, the third the name
    ''' and the fourth the email, each passed to Desencripta with the same 777 argument. Later lines
    ''' are read and ignored. Any exception, such as a missing file, is swallowed and the values
    ''' stay as they were.
    ''' </summary>
    Private Sub BuscaIDPOS()
        Dim line As String = ""
        Dim contador As Integer = 0
        Try
            Dim sr As StreamReader = New StreamReader(sArchivoDLL)
            'Lee el archivo
            Do
                contador += 1
                line = sr.ReadLine()
                Select Case contador
                    Case 1
                        sIdPOS = Funciones.Desencripta(line, 777)
                    Case 2
                        sPIN = Funciones.Desencripta(line, 777)
                    Case 3
                        Nombre = Funciones.Desencripta(line, 777)
                    Case 4
                        Correo = Funciones.Desencripta(line, 777)
                End Select
            Loop Until line Is Nothing
            sr.Close()
        Catch ex As Exception
        End Try
        txtIdPOS.Text = sIdPOS
        txtNombre.Text = Nombre
        txtCorreo.Text = Correo
        ' Values taken from the file are locked. When the email is present, the name is also
        ' locked if filled and focus moves to the date, or else focus goes to the empty name. When
        ' only the name is present, it is locked and focus goes to the email.
        If txtCorreo.Text.Trim <> "" Then
            txtCorreo.Enabled = False
            If txtNombre.Text.Trim = "" Then
                txtNombre.Focus()
            Else
                txtNombre.Enabled = False
                dtFecha.Focus()
            End If
        Else
            If txtNombre.Text.Trim <> "" Then
                txtNombre.Enabled = False
                txtCorreo.Focus()
            End If

        End If

    End Sub
    ''' <summary>
    ''' The hover and press handlers for both buttons only swap background colours.
    ''' </summary>
    Private Sub btnAceptar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmdAceptar.MouseDown
        cmdAceptar.BackColor = Color.SkyBlue
    End Sub
    Private Sub btnAceptar_MouseEnter(sender As Object, e As System.EventArgs) Handles cmdAceptar.MouseEnter
        cmdAceptar.BackColor = Color.LightBlue
    End Sub
    Private Sub btnAceptar_MouseLeave(sender As Object, e As System.EventArgs) Handles cmdAceptar.MouseLeave
        cmdAceptar.BackColor = Color.White
    End Sub
    Private Sub btnAceptar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmdAceptar.MouseUp
        cmdAceptar.BackColor = Color.LightBlue
    End Sub
    Private Sub btnCancelar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmdCancelar.MouseDown
        cmdCancelar.BackColor = Color.SkyBlue
    End Sub
    Private Sub btnCancelar_MouseEnter(sender As Object, e As System.EventArgs) Handles cmdCancelar.MouseEnter
        cmdCancelar.BackColor = Color.LightBlue
    End Sub
    Private Sub btnCancelar_MouseLeave(sender As Object, e As System.EventArgs) Handles cmdCancelar.MouseLeave
        cmdCancelar.BackColor = Color.White
    End Sub
    Private Sub btnCancelar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmdCancelar.MouseUp
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub txtNombre_Leave(sender As Object, e As EventArgs) Handles txtNombre.Leave
        ' Text is trimmed and passed through QuitaAcentos each time the field loses focus, before
        ' it is sent.
        txtNombre.Text = Funciones.QuitaAcentos(txtNombre.Text.Trim())
    End Sub

    Private Sub txtCorreo_Leave(sender As Object, e As EventArgs) Handles txtCorreo.Leave
        txtCorreo.Text = Funciones.QuitaAcentos(txtCorreo.Text.Trim)
    End Sub

    Private Sub txtFolio_Leave(sender As Object, e As EventArgs) Handles txtReferencia.Leave
        txtReferencia.Text = Funciones.QuitaAcentos(txtReferencia.Text.Trim)
    End Sub

    Private Sub txtComentarios_Leave(sender As Object, e As EventArgs) Handles txtMensaje.Leave
        txtMensaje.Text = Funciones.QuitaAcentos(txtMensaje.Text.Trim)
    End Sub

    ''' <summary>
    ''' Handles both typed text and list selection, so every keystroke clears the accounts and
    ''' queries ConsultaCuentas again with the current bank text.
    ''' </summary>
    Private Sub cbBancos_TextChanged(sender As Object, e As EventArgs) Handles cbBancos.TextChanged, cbBancos.SelectedIndexChanged
        cbCuentas.Items.Clear()
        Dim dt As DataTable = servicioTae.ConsultaCuentas(cbBancos.Text).Tables(0)
        For Each drow As Object In dt.Rows
            cbCuentas.Items.Add(drow("cuenta"))
        Next
    End Sub

End Class
