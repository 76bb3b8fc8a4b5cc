''' <summary>
''' Registers a new point of sale with the remote service held in tae and, when the service answers
''' "Ok.", replaces the local file at ArchivoDLL with the encrypted credentials. On Load, an
''' existing file triggers a confirmation. On Aceptar, the form validates the fields, builds a
''' candidate ID through IDPOS, generates a random PIN and a random hex value with EnteroAleatorio,
''' and sends everything through AltaPDV. The constructor used decides which caller reference is
''' set. Cancelling writes a result back to that caller. The ArchivoDLL path is shared between the
''' Load check and the file written after a successful registration.
''' </summary>
Public Class frmAltaPDV

    ' ******************************************************************
    '    Identificador de PDV o POS (Point Of Sale)  (IDPOS)  7 Numericos + 5Alfanumericos
    ' ******************************************************************
    Dim sPosibleIDPOS As String = ""
    ''' <summary>
    ''' Service client used for three calls in order: the next consecutive (TraeSiguiente), the
    ''' uniqueness check (VerificaID) and the registration itself (AltaPDV).
    ''' </summary>
    Dim tae As New TiempoAire.Tae.TiempoAire
    ''' <summary>
    ''' Caller references: each constructor fills in at most one of them. cmdCancelar_Click uses
    ''' whichever one is set to report a cancellation.
    ''' </summary>
    Dim ParentPago As TiempoAire.frmDepositos
    Dim ParentObject As Servicios
    Dim ParentRecargas As TiempoAire.frmRecargaTAE
    Dim ParentPagoSrv As TiempoAire.frmPagodeServicios
    ''' <summary>
    ''' Path of the local credentials file; it is checked on Load, deleted and rewritten after a
    ''' successful registration.
    ''' </summary>
    Dim ArchivoDLL As String = ""
    Public Sub New(ByVal PO As Servicios, ByVal sArchivoDLL As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ParentPago = Nothing
        ParentRecargas = Nothing
        ParentObject = PO
        ArchivoDLL = sArchivoDLL

    End Sub
    ''' <summary>
    ''' Opened from frmDepositos, name and e-mail arrive prefilled; the Leave handlers still
    ''' normalise them if the user enters and leaves those boxes.
    ''' </summary>
    Public Sub New(ByVal PO As frmDepositos, ByVal sNombre As String, ByVal sCorreo As String, ByVal sArchivoDLL As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ArchivoDLL = sArchivoDLL
        ParentPago = PO
        ParentObject = Nothing
        ParentRecargas = Nothing
        txtNombre.Text = sNombre
        txtCorreo.Text = sCorreo
    End Sub
    Public Sub New(ByVal PO As frmRecargaTAE, ByVal sArchivoDLL As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ParentPago = Nothing
        ParentObject = Nothing
        ParentRecargas = PO
        ArchivoDLL = sArchivoDLL

    End Sub
    Public Sub New(ByVal PO As frmPagodeServicios, ByVal sArchivoDLL As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ParentPago = Nothing
        ParentObject = Nothing
        ParentPagoSrv = PO
        ArchivoDLL = sArchivoDLL

    End Sub
    ''' <summary>
    ''' Paints a vertical gradient behind the controls, DodgerBlue at the top fading to LightBlue at
    ''' the bottom.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaint(e)

        Dim r As New Rectangle(New Point(0, 0), Me.ClientSize)

        ' Dado que el tamaño del formulario puede ser cero al iniciar la aplicación, 
        ' se evita la excepción ArgumentException debida al tamaño del área de cliente igual a cero.

        If r.Height = 0 Or r.Width = 0 Then
            Exit Sub  'Esta instrucción se incluye para evitar la excepción "ArgumentException"
        End If

        Dim brush As New System.Drawing.Drawing2D.LinearGradientBrush _
                    (r, Color.DodgerBlue, Color.LightBlue, _
                     System.Drawing.Drawing2D.LinearGradientMode.Vertical)

        e.Graphics.FillRegion(brush, New Region(r))
    End Sub
    ' ******************************************************************
    '   ALTA DE PDV
    ' ******************************************************************
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        'VALIDACIONES
        Dim strPIN As String = EnteroAleatorio(1, 999999).ToString
        Dim _HEX As String = DecToHex(EnteroAleatorio(1, 65535))
        Dim strPDV As String = ""
        'Variables a enviar
        Dim sRecibirInfo As Integer
        ' Checkboxes are sent to the service as 1 or 0 integers rather than Booleans.
        If chkRecibirInfo.Checked = True Then
            sRecibirInfo = 1
        Else
            sRecibirInfo = 0
        End If
        Dim sNotificar As Integer
        If chkNotificacion.Checked = True Then
            sNotificar = 1
        Else
            sNotificar = 0
        End If
        Dim dMontoNotificacion As Double
        Try
            If String.IsNullOrEmpty(txtMontoN.Text) = True Then
                dMontoNotificacion = 0
            Else
                ' Implicit String-to-Double conversion: text such as "abc" throws, which lands in
                ' the Catch while strPDV is still "", so the failure message shows an empty reason
                ' and the button is re-enabled.
                dMontoNotificacion = txtMontoN.Text
            End If
            ' Disabled while the service call runs so a second click cannot send a duplicate
            ' registration; every non-closing path below turns it back on.
            cmdAceptar.Enabled = False
            If ValidaDatos() = True Then
                ' IDPOS returns either the candidate ID or the literal "Error", and that value is
                ' passed to AltaPDV as is.
                sPosibleIDPOS = IDPOS()
                strPDV = tae.AltaPDV(sPosibleIDPOS, strPIN, txtNombre.Text, txtDireccion.Text, txtCiudad.Text, _
                                     cmbEstado.Text, txtTelefono.Text, _
                                     txtCorreo.Text, _HEX, cmbGiro.Text, _
                                     txtNegocio.Text, sRecibirInfo, txtCelular.Text, sNotificar, dMontoNotificacion)

                ' Only the exact string "Ok." counts as success; any other answer from AltaPDV is
                ' shown to the user as the reason.
                If strPDV = "Ok." Then

                    ' The previous file is removed only here, after the service accepted the new
                    ' registration, so declining or cancelling earlier keeps the old data on disk.
                    EliminaArchivo(ArchivoDLL)

                    'Guardar el archivo
                    Dim strArchivo As String = Encripta(sPosibleIDPOS, 777) & vbCrLf
                    strArchivo &= Encripta(strPIN, 777) & vbCrLf
                    strArchivo &= Encripta(txtNombre.Text.Trim, 777) & vbCrLf
                    strArchivo &= Encripta(txtCorreo.Text.Trim, 777) & vbCrLf

                    strArchivo &= Encripta("esunejemplo debido", 777) & Encripta("esunejemplo debido", 234) & vbCrLf
                    strArchivo &= Encripta("unade todaslas diez", 888) & Encripta("unade todaslas diez", 728) & vbCrLf
                    strArchivo &= Encripta("frasedescorcentante", 59) & Encripta("frasedescorcentante", 519) & vbCrLf
                    strArchivo &= Encripta("queinvolucra a la", 888) & Encripta("queinvolucra a la", 345) & vbCrLf
                    strArchivo &= Encripta("noescapazdeexpresar", 599) & Encripta("noescapazdeexpresar", 182) & vbCrLf
                    strArchivo &= Encripta("tienedie zpesos", 727) & Encripta("tienedie zpesos", 278) & vbCrLf
                    strArchivo &= Encripta("ningundañoenlo", 234) & Encripta("ningundañoenlo", 204) & vbCrLf
                    strArchivo &= Encripta("sentidod e o r", 894) & Encripta("sentidod e o r", 675) & vbCrLf
                    strArchivo &= Encripta("comunienta cion", 888) & Encripta("comunienta cion", 432) & vbCrLf
                    strArchivo &= Encripta("comunienta cion", 123) & Encripta("comunienta cion", 373) & vbCrLf
                    strArchivo &= Encripta("sentidod e o r", 498) & Encripta("sentidod e o r", 345) & vbCrLf
                    strArchivo &= Encripta("ningundañoenlo", 432) & Encripta("ningundañoenlo", 568) & vbCrLf
                    strArchivo &= Encripta("tienedie zpesos", 72) & Encripta("tienedie zpesos", 509) & vbCrLf
                    strArchivo &= Encripta("noescapazdeexpresar", 995) & Encripta("noescapazdeexpresar", 785) & vbCrLf

                    strArchivo &= Encripta("queinvolucra a la", 554) & Encripta("queinvolucra a la", 679) & vbCrLf
                    strArchivo &= Encripta("frasedescorcentante", 376) & Encripta("frasedescorcentante", 453) & vbCrLf
                    strArchivo &= Encripta("unade todaslas diez", 332) & Encripta("unade todaslas diez", 291) & vbCrLf
                    strArchivo &= Encripta("esunejemplo debido", 649) & Encripta("esunejemplo debido", 609)
                    CreaArchivo(ArchivoDLL, strArchivo)

                    MyMessage("Alta realizada correctamente, en breve recibira un correo con su confirmacion y sus datos.", 1, "")
                    Me.Close()
                Else
                    MyMessage("Su punto de venta no pudo registrarse, inténtelo nuevamente dando clic en el botón Aceptar" & vbCrLf & _
                              vbCrLf & "Motivo:" & vbCrLf & strPDV, 1, "")
                    cmdAceptar.Enabled = True
                End If
            Else
                cmdAceptar.Enabled = True
            End If
        Catch ex As Exception
            ' strPDV holds "Ok." here only if the exception came after a successful AltaPDV, that
            ' is, while deleting or writing the file or showing the message.
            If strPDV = "Ok." Then
                ' The service already registered it: another Aceptar would register a second point of sale
                MyMessage("Alta realizada correctamente, pero sus datos no pudieron guardarse en este equipo:" & vbCrLf & ex.Message, 1, "")
                Me.Close()
            Else
                ' Reached when the exception happened before or inside AltaPDV, so nothing is
                ' known to be registered and retrying is allowed.
                MyMessage("Su punto de venta no pudo registrarse, inténtelo nuevamente dando clic en el botón Aceptar" & vbCrLf & _
                          vbCrLf & "Motivo:" & vbCrLf & strPDV, 1, "")
                cmdAceptar.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a candidate ID from the service's next consecutive plus a random hex suffix, and
    ''' returns it only if the service reports it unused; otherwise it returns "Error" with no
    ''' retry.
    ''' </summary>
    Private Function IDPOS() As String
        Dim intConsecutivo As Integer = 0
        Dim strHEX As String = ""
        Dim strResp As String = ""
        Dim sName As String = ""
        Dim intRes As Integer = 0
        ' A consecutive of 0 is treated as a failure of the service.
        intConsecutivo = tae.TraeSiguiente("IDPOS")
        If intConsecutivo = 0 Then
            sName = "Error"
        Else
            ' The range 1..1048575 fits in at most five hexadecimal digits.
            strHEX = DecToHex(EnteroAleatorio(1, 1048575))
            ' Also writes the field as a side effect; the caller then overwrites it with the
            ' return value, so on a failed check the field ends as "Error".
            sPosibleIDPOS = "MBPS" & strCero(intConsecutivo, 7) & strHEX
            ' Only a result of 0 accepts the candidate; any other value rejects it.
            intRes = tae.VerificaID(sPosibleIDPOS)
            If intRes = 0 Then
                sName = sPosibleIDPOS
            Else
                sName = "Error"
            End If
        End If
        Return sName
    End Function

    ''' <summary>
    ''' Returns a uniformly distributed integer from iMin to iMax inclusive, using rejection
    ''' sampling over a 32-bit random value.
    ''' </summary>
    Private Function EnteroAleatorio(ByVal iMin As Integer, ByVal iMax As Integer) As Integer
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            Dim rango As UInteger = CUInt(iMax - iMin) + 1UI
            ' limite is the largest multiple of rango not above UInteger.MaxValue. For 1..999999:
            ' rango = 999999, MaxValue Mod rango = 971589, limite = 4293995706 = 999999 × 4294.
            ' Values from 0 to limite−1 then split evenly across all residues.
            Dim limite As UInteger = UInteger.MaxValue - (UInteger.MaxValue Mod rango)
            Dim buf(3) As Byte
            Dim valor As UInteger
            Do
                rng.GetBytes(buf)
                valor = BitConverter.ToUInt32(buf, 0)
            Loop While valor >= limite
            Return iMin + CInt(valor Mod rango)
        End Using
    End Function

    ''' <summary>
    ''' Checks the required fields in screen order and stops at the first failure, showing a message
    ''' and focusing that control. Celular, giro, negocio and monto de notificación are not checked.
    ''' </summary>
    Private Function ValidaDatos() As Boolean
        If txtNombre.Text.Trim = "" Then
            MyMessage("Debe teclear el nombre de la persona o negocio que esta a punto de registrar", 1, "")
            txtNombre.Focus()
            Return False
        End If
        If txtDireccion.Text.Trim = "" Then
            MyMessage("Debe teclear la dirección de la persona o negocio que esta a punto de registrar", 1, "")
            txtDireccion.Focus()
            Return False
        End If
        If txtCiudad.Text.Trim = "" Then
            MyMessage("Debe teclear la ciudad donde se ubica la dirección de la persona o negocio que esta a punto de registrar", 1, "")
            txtCiudad.Focus()
            Return False
        End If
        If cmbEstado.Text.Trim = "" Then
            MyMessage("Debe seleccionar el estado", 1, "")
            cmbEstado.Focus()
            Return False
        End If
        If txtTelefono.Text.Trim = "" Then
            MyMessage("Debe teclear el teléfono de la persona o negocio que esta a punto de registrar", 1, "")
            txtTelefono.Focus()
            Return False
        End If
        If txtCorreo.Text.Trim = "" Then
            MyMessage("Debe teclear el correo electrónico de la persona o negocio que esta a punto de registrar", 1, "")
            txtCorreo.Focus()
            Return False
        End If
        ' Format is checked only after the emptiness test, so a blank e-mail gets the "must type"
        ' message rather than the format one.
        If IsValidEmail(txtCorreo.Text.Trim) = False Then
            MyMessage("El formato de correo no es valido", 1, "")
            txtCorreo.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Hover feedback for both buttons: White at rest, LightBlue while hovered or released, SkyBlue
    ''' while pressed.
    ''' </summary>
    Private Sub btnAceptar_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdAceptar.MouseDown
        cmdAceptar.BackColor = Color.SkyBlue
    End Sub

    Private Sub btnAceptar_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.MouseEnter
        cmdAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnAceptar_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.MouseLeave
        cmdAceptar.BackColor = Color.White
    End Sub

    Private Sub btnAceptar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdAceptar.MouseUp
        cmdAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnCancelar_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdCancelar.MouseDown
        cmdCancelar.BackColor = Color.SkyBlue
    End Sub

    Private Sub btnCancelar_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.MouseEnter
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnCancelar_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.MouseLeave
        cmdCancelar.BackColor = Color.White
    End Sub

    Private Sub btnCancelar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdCancelar.MouseUp
        cmdCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub txtNombre_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNombre.Leave
        ' Each edited field is trimmed and passed through QuitaAcentos when focus leaves it, so
        ' the values validated and sent are the normalised ones.
        txtNombre.Text = QuitaAcentos(txtNombre.Text.Trim)
    End Sub

    Private Sub txtDireccion_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDireccion.Leave
        txtDireccion.Text = QuitaAcentos(txtDireccion.Text.Trim)
    End Sub

    Private Sub txtCiudad_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCiudad.Leave
        txtCiudad.Text = QuitaAcentos(txtCiudad.Text.Trim)
    End Sub

    Private Sub txtTelefono_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefono.Leave
        txtTelefono.Text = QuitaAcentos(txtTelefono.Text.Trim)
    End Sub

    Private Sub txtCorreo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCorreo.Leave
        txtCorreo.Text = QuitaAcentos(txtCorreo.Text.Trim)
    End Sub

    ' ******************************************************************
    ' ******************************************************************
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        ' The checks run in this order and only the first caller found receives a value. A form
        ' built with the frmPagodeServicios constructor gets nothing written back before closing.
        If IsNothing(ParentPago) = False Then
            ParentPago.sIdPOS = "Error"
        ElseIf IsNothing(ParentObject) = False Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
        ElseIf IsNothing(ParentRecargas) = False Then
            ParentRecargas.IDPOS = "Salir"
        End If
        Me.Close()
    End Sub

    Private Sub frmAltaPDV_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If a credentials file already exists, the user must confirm before continuing. Declining
        ' closes the form, and among the callers only ParentObject is told about the cancellation.
        If ExisteArchivo(ArchivoDLL) = True Then
            If Question("Se ha detectado que ya tiene registrado este punto de venta, si continua con este proceso los datos anteriores se eliminarán, aún asi desea continuar", 2, "") = False Then
                If IsNothing(ParentObject) = False Then
                    ParentObject.Respuesta = "Operación cancelada por el usuario"
                End If
                Me.Close()
            End If
        End If
    End Sub
End Class
