''' <summary>
''' Collects an ID POS, a numeric PIN and an email address, asks a Tae.TiempoAire object for the
''' point-of-sale data, and rewrites the file named by ArchivoDLL with that data followed by a fixed
''' block of Encripta lines. The constructor used decides how the outcome is reported: a Servicios
''' caller gets a Respuesta text, and a frmRecargaTAE caller gets IDPOS and PIN. On load, an
''' existing file needs the user's confirmation, because accepting deletes it. ValidaCaptura must
''' pass before the lookup runs, and btnAceptar stays disabled while a request is in progress.
''' </summary>
Public Class frmRecuperaIDPOS
    ''' <summary>
    ''' The single TiempoAire instance that btnAceptar_Click uses for the data lookup.
    ''' </summary>
    Dim TAE As New Tae.TiempoAire
    Dim ConString As String = ""
    Dim ParentObject As Servicios
    Dim ParentRecarga As frmRecargaTAE
    Dim ParentPagoSrv As frmPagodeServicios
    ''' <summary>
    ''' Path of the file checked on load, then deleted and rewritten on accept.
    ''' </summary>
    Dim ArchivoDLL As String = ""

    Public Sub New(ByVal PR As frmRecargaTAE, sArchivoDLL As String)
        InitializeComponent()
        ParentRecarga = PR
        ParentObject = Nothing
        ArchivoDLL = sArchivoDLL
    End Sub
    Public Sub New(ByVal PR As frmPagodeServicios, sArchivoDLL As String)
        InitializeComponent()
        ' Here neither ParentObject nor ParentRecarga is assigned, so accept and cancel report
        ' nothing back and only close the form.
        ParentPagoSrv = PR
        ParentObject = Nothing
        ArchivoDLL = sArchivoDLL
    End Sub
    Public Sub New(ByVal PO As Servicios, sArchivoDLL As String)
        InitializeComponent()
        ParentObject = PO
        ParentRecarga = Nothing
        ArchivoDLL = sArchivoDLL
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim r As New Rectangle(New Point(0, 0), ClientSize)
        ' A zero-sized client area, for example when minimized, would make the gradient brush
        ' constructor throw, so painting is skipped.
        If r.Height = 0 Or r.Width = 0 Then Exit Sub
        Dim gradient As New Drawing2D.LinearGradientBrush(r, Color.DodgerBlue, Color.LightBlue, Drawing2D.LinearGradientMode.Vertical)
        e.Graphics.FillRegion(gradient, New Region(r))
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Disabled first so a second click cannot start another request; every early exit and the
        ' Catch turn it back on.
        btnAceptar.Enabled = False
        Try
            If Not ValidaCaptura() Then
                btnAceptar.Enabled = True
                Exit Sub
            End If

            Dim Datos As String = ""
            ' If the PIN's digits overflow an Integer, CInt throws, and the Catch reports it.
            Datos = TAE.RecuperaDatosDeIDPOS(txtIDPOS.Text.Trim, CInt(txtPIN.Text.Trim), txtCorreo.Text.Trim)
            ' A failed lookup is recognised only by this exact text, so it must match what
            ' RecuperaDatosDeIDPOS returns character for character; any other reply is written to
            ' the file as data.
            If Datos = "Los datos que debe ingresar se enviaron a su correo cuando registro por primera vez su punto de venta, si no cuenta con ese correo póngase en contacto con FenriBex POS Desarrollos" Then
                MyMessage(Datos, 1, "")
                btnAceptar.Enabled = True
                Exit Sub
            End If


            ' The old file is removed before writing, so if anything below throws, the previous
            ' data are already gone.
            EliminaArchivo(ArchivoDLL)
            Datos = Datos & vbNewLine

            ' Each line appends two Encripta results for the same phrase with different numbers,
            ' then a newline. The phrases, numbers and order fix the file's content.
            Datos = Datos & Encripta("esunejemplo debido", 777) + Encripta("esunejemplo debido", 234) & vbNewLine
            Datos = Datos & Encripta("unade todaslas diez", 888) + Encripta("unade todaslas diez", 728) & vbNewLine
            Datos = Datos & Encripta("frasedescorcentante", 759) + Encripta("frasedescorcentante", 519) & vbNewLine

            Datos = Datos & Encripta("queinvolucra a la", 888) + Encripta("queinvolucra a la", 345) & vbNewLine
            Datos = Datos & Encripta("noescapazdeexpresar", 599) + Encripta("noescapazdeexpresar", 182) & vbNewLine
            Datos = Datos & Encripta("tienedie zpesos", 727) + Encripta("tienedie zpesos", 278) & vbNewLine

            Datos = Datos & Encripta("ningundañoenlo", 234) + Encripta("ningundañoenlo", 204) & vbNewLine
            Datos = Datos & Encripta("sentidod e o r", 894) + Encripta("sentidod e o r", 675) & vbNewLine
            Datos = Datos & Encripta("comunienta cion", 888) + Encripta("comunienta cion", 432) & vbNewLine

            Datos = Datos & Encripta("comunienta cion", 123) + Encripta("comunienta cion", 373) & vbNewLine
            Datos = Datos & Encripta("sentidod e o r", 498) + Encripta("sentidod e o r", 345) & vbNewLine
            Datos = Datos & Encripta("ningundañoenlo", 432) + Encripta("ningundañoenlo", 568) & vbNewLine

            Datos = Datos & Encripta("tienedie zpesos", 572) + Encripta("tienedie zpesos", 509) & vbNewLine
            Datos = Datos & Encripta("noescapazdeexpresar", 995) + Encripta("noescapazdeexpresar", 785) & vbNewLine
            Datos = Datos & Encripta("queinvolucra a la", 554) + Encripta("queinvolucra a la", 679) & vbNewLine


            Datos = Datos & Encripta("frasedescorcentante", 376) + Encripta("frasedescorcentante", 453) & vbNewLine
            Datos = Datos & Encripta("unade todaslas diez", 332) + Encripta("unade todaslas diez", 291) & vbNewLine
            ' The last line has no trailing newline.
            Datos = Datos & Encripta("esunejemplo debido", 649) + Encripta("esunejemplo debido", 609)

            CreaArchivo(ArchivoDLL, Datos)

            ' ParentObject takes precedence. The recharge form receives the trimmed PIN text, not
            ' the converted Integer.
            If Not IsNothing(ParentObject) Then
                ParentObject.Respuesta = "Ok"
            Else
                If Not IsNothing(ParentRecarga) Then
                    ParentRecarga.IDPOS = txtIDPOS.Text.Trim
                    ParentRecarga.PIN = txtPIN.Text.Trim
                End If
            End If
            Me.Close()
        Catch ex As Exception
            ' The exception text is appended so the user sees the cause, and the button is
            ' re-enabled for a retry.
            MyMessage("La operación solicitada no pudo ser procesada, inténtelo nuevamente dando clic en el botón Aceptar" & vbNewLine & vbNewLine & "Motivo:" & vbNewLine + ex.Message, 4, "Error")
            btnAceptar.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Checks ID POS, PIN, then email. The first empty field shows a message, takes focus and
    ''' returns False. Text made only of spaces counts as empty because of Trim.
    ''' </summary>
    Private Function ValidaCaptura() As Boolean
        If txtIDPOS.Text.Trim = "" Then
            MyMessage("Debe teclear el ID POS que le fue enviado por correo electrónico cuando dio de alta el punto de venta", 1, "")
            txtIDPOS.Focus()
            Return False
        End If

        If txtPIN.Text.Trim = "" Then
            MyMessage("Debe teclear el PIN que le fue enviado por correo electrónico cuando dio de alta el punto de venta", 1, "")
            txtPIN.Focus()
            Return False
        End If

        If txtCorreo.Text.Trim = "" Then
            MyMessage("Debe teclear el correo electrónico cuando dio de alta el punto de venta", 1, "")
            txtCorreo.Focus()
            Return False
        End If

        Return True
    End Function

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Cancel mirrors accept: a Servicios caller gets the cancellation text, and a recharge
        ' caller gets IDPOS set to "Salir" as its exit marker.
        If Not IsNothing(ParentObject) Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
        Else
            If Not IsNothing(ParentRecarga) Then
                ParentRecarga.IDPOS = "Salir"
            End If
        End If
        Me.Close()
    End Sub

    Private Sub txtPIN_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPIN.KeyPress
        ' Only digits and control keys such as Backspace reach the box; every other key press is
        ' swallowed.
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub
    Private Sub btnAceptar_MouseDown(sender As Object, e As MouseEventArgs) Handles btnAceptar.MouseDown
        ' The press, hover and leave colours here and in the handlers below give both buttons the
        ' same visual feedback.
        btnAceptar.BackColor = Color.SkyBlue
    End Sub
    Private Sub btnAceptar_MouseEnter(sender As Object, e As EventArgs) Handles btnAceptar.MouseEnter
        btnAceptar.BackColor = Color.LightBlue
    End Sub
    Private Sub btnAceptar_MouseLeave(sender As Object, e As EventArgs) Handles btnAceptar.MouseLeave
        btnAceptar.BackColor = Color.White
    End Sub
    Private Sub btnAceptar_MouseUp(sender As Object, e As MouseEventArgs) Handles btnAceptar.MouseUp
        btnAceptar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnCancelar_MouseDown(sender As Object, e As MouseEventArgs) Handles btnCancelar.MouseDown
        btnCancelar.BackColor = Color.SkyBlue
    End Sub

    Private Sub btnCancelar_MouseEnter(sender As Object, e As EventArgs) Handles btnCancelar.MouseEnter
        btnCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub btnCancelar_MouseLeave(sender As Object, e As EventArgs) Handles btnCancelar.MouseLeave
        btnCancelar.BackColor = Color.White
    End Sub

    Private Sub btnCancelar_MouseUp(sender As Object, e As MouseEventArgs) Handles btnCancelar.MouseUp
        btnCancelar.BackColor = Color.LightBlue
    End Sub

    Private Sub frmRecuperaIDPOS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Declining the question closes the dialog before anything is entered, and a Servicios
        ' caller is told the operation was cancelled.
        If ExisteArchivo(ArchivoDLL) Then
            If Not Question("Se ha detectado que ya tiene registrada esta estación de trabajo, si continua con este proceso los datos anteriores se eliminarán, aún asi desea continuar", 2, "") Then
                If Not IsNothing(ParentObject) Then
                    ParentObject.Respuesta = "Operación cancelada por el usuario"
                End If
                Me.Close()
            End If
        End If
    End Sub

    Private Sub txtCorreo_Leave(sender As Object, e As EventArgs) Handles txtCorreo.Leave
        ' Accents are removed when focus leaves the field, so the cleaned address is what
        ' validation and the lookup read.
        txtCorreo.Text = QuitaAcentos(txtCorreo.Text.Trim)
    End Sub
End Class
