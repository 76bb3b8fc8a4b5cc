' Lets a point-of-sale operator report a bank deposit or transfer to the payment web service. The
' constructor reads the terminal id, PIN, name and email from a file, fills the form and locks the
' name and email fields that already have values. On load the bank combo is filled from the
' service, and every change of bank text reloads the account list. Accept validates the capture,
' sends the report with the stored id and PIN, shows the result and closes. Only the cancel paths
' write a message into the parent's Respuesta.
Imports System.IO

Public Class frmDepositosServicios
    ''' <summary>
    ''' One service proxy, shared by the load, bank-change and accept handlers.
    ''' </summary>
    Dim PagosWS As New PagoServicios.PagosServicios
    Public sIdPOS As String = ""
    Public sPIN As String = ""
    Dim Nombre As String = ""
    Dim Correo As String = ""
    ''' <summary>
    ''' The cancel paths write to Respuesta, so the form must be built with the two-argument
    ''' constructor; the parameterless one leaves this Nothing.
    ''' </summary>
    Public ParentObject As Servicios
    Public sArchivoDLL As String

    Public Sub New()
        'Llamada necesaria para el Diseñador.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' InitializeComponent must run before BuscaIDPOS, because BuscaIDPOS writes to the text boxes,
    ''' and sArchivoDLL must be assigned before the file is opened.
    ''' </summary>
    Public Sub New(ByVal PO As Servicios, ByVal ArchivoDLL As String)
        InitializeComponent()
        ParentObject = PO
        sArchivoDLL = ArchivoDLL
        BuscaIDPOS()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim r As New Rectangle(New Point(0, 0), Me.ClientSize)
        ' LinearGradientBrush throws on a rectangle with zero width or height, which happens when
        ' the window is minimized, so painting stops here.
        If r.Height = 0 Or r.Width = 0 Then Exit Sub
        Dim br As New System.Drawing.Drawing2D.LinearGradientBrush(r, Color.DodgerBlue, Color.LightBlue, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        e.Graphics.FillRegion(br, New Region(r))
    End Sub

    Private Sub Depositos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim dtBanco As DataTable
        'Inicializamos el combo del banco
        dtBanco = PagosWS.ConsultaBanco.Tables(0)
        For Each fila In dtBanco.Rows
            cbBancos.Items.Add(fila("banco"))
        Next

        ' Load runs after the constructor, so this shows the same id that BuscaIDPOS already set.
        txtIdPOS.Text = sIdPOS
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        Dim dMonto As Double
        Dim sRespuesta As String = ""

        ' Disabled so a second click cannot send a second report while the call runs; it is
        ' re-enabled only when validation fails, because both service outcomes close the form.
        cmdAceptar.Enabled = False
        If ValidaCaptura() = False Then cmdAceptar.Enabled = True : Exit Sub
        ' Implicit text-to-Double conversion, which is safe from exceptions here because
        ' ValidaCaptura has already checked IsNumeric and a value above zero.
        dMonto = txtMonto.Text

        'Enviamos el reporte de depositos
        sRespuesta = PagosWS.DepositosServicios(sIdPOS, sPIN, dMonto, cbBancos.Text.Trim, txtReferencia.Text.Trim, txtMensaje.Text.Trim, dtFecha.Value)
        ' Only the exact text "Ok." counts as success; any other reply is appended to the error
        ' message.
        If sRespuesta = "Ok." Then
            Funciones.MyMessage("Reporte exitoso, debe esperar a que se active su saldo", Funciones.Mensajes.Informativo, "Mensaje")
            Me.Close()
        Else
            Funciones.MyMessage("Error al enviar reporte " & sRespuesta, Funciones.Mensajes.Error, "Error")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Checks the bank, the reference, an empty amount, then a numeric positive amount, in that
    ''' order; the first failure focuses its field, shows a message and returns False.
    ''' </summary>
    Private Function ValidaCaptura() As Boolean
        If String.IsNullOrEmpty(cbBancos.Text) Then cbBancos.Focus() : Funciones.MyMessage("Debe teclear el banco donde se realizo el deposito o transferencia", Funciones.Mensajes.Informativo, "") : Return False
        If String.IsNullOrEmpty(txtReferencia.Text) Then txtReferencia.Focus() : Funciones.MyMessage("Debe teclear la referencia del deposito o transferencia", Funciones.Mensajes.Informativo, "") : Return False
        If String.IsNullOrEmpty(txtMonto.Text) Then Funciones.MyMessage("Debe teclear el importe del deposito", Funciones.Mensajes.Informativo, "") : txtMonto.Focus() : Return False
        ' OrElse stops "abc" before the comparison, which would otherwise throw on the
        ' string-to-number conversion; "0" and "-5" pass IsNumeric but fail the comparison.
        If Not IsNumeric(txtMonto.Text) OrElse txtMonto.Text <= 0 Then txtMonto.Focus() : Funciones.MyMessage("El monto no puede ser menor o igual a 0", Funciones.Mensajes.Informativo, "") : Return False

        Return True
    End Function

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        ParentObject.Respuesta = "Operación cancelada por el usuario"
        Me.Close()
    End Sub

    Private Sub Form1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Lines are taken by position: 1 is the id, 2 the PIN, 3 the name and 4 the email. Later lines
    ''' are read but ignored. If the file is missing or any other exception occurs, the fields keep
    ''' whatever values they already had and the form still opens.
    ''' </summary>
    Private Sub BuscaIDPOS()
        'Leemos el id de la maquina
        Dim objStream As StreamReader
        Dim linea As String = ""
        Dim CantRegistros As Integer = 0

        Try
            objStream = New StreamReader(sArchivoDLL)
            Do
                CantRegistros += 1
                linea = objStream.ReadLine
                Select Case CantRegistros
                    Case 1
                        sIdPOS = Funciones.Desencripta(linea, 777)
                    Case 2
                        sPIN = Funciones.Desencripta(linea, 777)
                    Case 3
                        Nombre = Funciones.Desencripta(linea, 777)
                    Case 4
                        Correo = Funciones.Desencripta(linea, 777)
                End Select
            Loop Until linea Is Nothing
            objStream.Close()

        Catch ex As Exception
        End Try

        txtIdPOS.Text = sIdPOS
        txtNombre.Text = Nombre
        txtCorreo.Text = Correo

        ' Email only: lock email and focus the name. Both: lock both and focus the date. Name
        ' only: lock name and focus the email. Neither: nothing is locked.
        If txtCorreo.Text.Trim <> "" Then
            txtCorreo.Enabled = False
            If txtNombre.Text.Trim <> "" Then
                txtNombre.Enabled = False
                dtFecha.Focus()
            Else
                txtNombre.Focus()
            End If
        ElseIf txtNombre.Text.Trim <> "" Then
            txtNombre.Enabled = False
            txtCorreo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The hover and press colours are: white when idle, light blue on hover and after release, sky
    ''' blue while the button is held. The Cancelar handlers below follow the same pattern.
    ''' </summary>
    Private Sub btnAceptar_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdAceptar.MouseDown
        cmdAceptar.BackColor = Color.SkyBlue
    End Sub

    Private Sub btnAceptar_MouseEnter(sender As Object, e As EventArgs) Handles cmdAceptar.MouseEnter
        cmdAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnAceptar_MouseLeave(sender As Object, e As EventArgs) Handles cmdAceptar.MouseLeave
        cmdAceptar.BackColor = Color.White
    End Sub

    Private Sub btnAceptar_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdAceptar.MouseUp
        cmdAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnCancelar_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdCancelar.MouseDown
        cmdCancelar.BackColor = Color.SkyBlue
    End Sub

    Private Sub btnCancelar_MouseEnter(sender As Object, e As EventArgs) Handles cmdCancelar.MouseEnter
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnCancelar_MouseLeave(sender As Object, e As EventArgs) Handles cmdCancelar.MouseLeave
        cmdCancelar.BackColor = Color.White
    End Sub

    Private Sub btnCancelar_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdCancelar.MouseUp
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    ''' <summary>
    ''' Each Leave handler trims the text and passes it through QuitaAcentos before focus moves on.
    ''' </summary>
    Private Sub txtNombre_Leave(sender As Object, e As EventArgs) Handles txtNombre.Leave
        txtNombre.Text = Funciones.QuitaAcentos(txtNombre.Text.Trim)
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
    ''' This fires on every text change, including each typed character, so each keystroke queries
    ''' the service and rebuilds cbCuentas from the "cuenta" column.
    ''' </summary>
    Private Sub cbBancos_TextChanged(sender As Object, e As EventArgs) Handles cbBancos.TextChanged
        Dim dtCuentas As DataTable

        'Inicializamos el combo de cuentas
        dtCuentas = PagosWS.ConsultaCuentas(cbBancos.Text).Tables(0)
        cbCuentas.Items.Clear()
        For Each fila In dtCuentas.Rows
            cbCuentas.Items.Add(fila("cuenta"))
        Next
    End Sub
End Class
