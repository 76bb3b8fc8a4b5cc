Imports TiempoAire.Funciones
Imports System.Xml.Serialization
Imports System.IO
Imports System.Drawing.Drawing2D

Public Class frmRecargaTAE
    ''' <summary>
    ''' Holds the caller's object; every exit path writes its Respuesta field with the outcome text
    ''' so the caller can read it after this form closes.
    ''' </summary>
    Public ParentObject As Servicios
    ''' <summary>
    ''' Public, and together with PIN filled from the credentials file in BuscaIDPOSyPIN; the load
    ''' handler treats either one empty as an unregistered point of sale and treats the value
    ''' "Salir" as a request to abandon.
    ''' </summary>
    Public IDPOS As String = ""
    Public PIN As String = ""
    ''' <summary>
    ''' Path of the file whose first two lines hold the encrypted IDPOS and PIN; it is also handed
    ''' to the registration dialogs.
    ''' </summary>
    Private ArchivoDLL As String = ""
    ''' <summary>
    ''' Passed unchanged as a parameter of the top-up request.
    ''' </summary>
    Private nVenta As Integer
    Private UsuarioMBP As String

    ''' <summary>
    ''' Fills the whole client area with a vertical gradient from DodgerBlue at the top to LightBlue
    ''' at the bottom, drawn after the base painting.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim PanelRect As New Rectangle(New Point(0, 0), Me.ClientSize)
        ' LinearGradientBrush throws when the rectangle has zero width or height, which happens
        ' when the form is minimised.
        If PanelRect.Height = 0 Or PanelRect.Width = 0 Then Exit Sub
        Dim gradientBrush As New LinearGradientBrush(PanelRect, Color.DodgerBlue, Color.LightBlue, LinearGradientMode.Vertical)
        e.Graphics.FillRegion(gradientBrush, New Region(PanelRect))
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A non-empty provider locks the carrier list to that single entry and loads its amounts; an
    ''' empty provider fills the list from the service and lets the user pick one.
    ''' </summary>
    Public Sub New(ByVal PO As Servicios, ByVal sArchivoDLL As String, ByVal ProveedorTiempoAire As String, ByVal Venta As Integer, ByVal Usuario As String)
        InitializeComponent()
        ParentObject = PO
        ArchivoDLL = sArchivoDLL
        nVenta = Venta
        UsuarioMBP = Usuario
        If Not ProveedorTiempoAire = "" Then
            cbCarrier.Items.Add(ProveedorTiempoAire)
            ' Selecting the item changes the combo text, which also raises cbCarrier_TextChanged.
            cbCarrier.SelectedIndex = 0
            LlenaMontos(ProveedorTiempoAire)
            cbCarrier.Enabled = False
        Else
            LlenaOperadores()
        End If
    End Sub

    Private Sub frmRecargaTAE_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Failures in the message panel are swallowed so the form still opens when the service
        ' cannot be reached within the 5000 ms timeout.
        Try
            'Conectate al servicio
            Dim servicio As TiempoAire.Tae.TiempoAire = New TiempoAire.Tae.TiempoAire()
            servicio.Timeout = 5000
            'Cargamos los mensajes que llegan del servicio de TiempoAire
            wbMensajes.ScriptErrorsSuppressed = True
            wbMensajes.Navigate(servicio.URLdeServicio())
        Catch ex As Exception

        End Try

        ' Credentials must be read before the checks below; if the file is missing or unreadable,
        ' both values stay empty and registration is offered.
        BuscaIDPOSyPIN()
        If IDPOS = "" Or PIN = "" Then
            If Question("Su punto de venta aún no esta registrado." & vbNewLine & "Cuenta con datos que se le enviaron por correo electrónico para poder configurar los puntos de venta adicionales", 1, "") Then
                ' The dialog gets this form, and the "Salir" check after it closes depends on
                ' IDPOS having been set to that value while the dialog ran.
                Dim oDatosPos As frmRecuperaIDPOS = New frmRecuperaIDPOS(Me, ArchivoDLL)
                oDatosPos.StartPosition = FormStartPosition.CenterScreen
                oDatosPos.ShowDialog()
                If IDPOS = "Salir" Then
                    ParentObject.Respuesta = "No fue posible realizar la operación"
                    Me.Close()
                End If
            Else
                If Question("Desea realizar el proceso de alta del punto de venta", 1, "") Then
                    Dim oAltaPdV As frmAltaPDV = New frmAltaPDV(Me, ArchivoDLL)
                    oAltaPdV.StartPosition = FormStartPosition.CenterScreen
                    oAltaPdV.ShowDialog()
                    If IDPOS = "Salir" Then
                        ParentObject.Respuesta = "No fue posible realizar la operación"
                        Me.Close()
                    End If
                Else
                    ParentObject.Respuesta = "Operación cancelada por el usuario"
                    Me.Close()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The button is disabled before validation and re-enabled only when validation fails; in every
    ''' other case the form closes, so one click sends at most one request.
    ''' </summary>
    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        'Conectate al servicio
        Dim mensaje As String
        Dim servicio As TiempoAire.Tae.TiempoAire = New TiempoAire.Tae.TiempoAire()
        cmdAceptar.Enabled = False
        If ValidaDatos() = False Then
            cmdAceptar.Enabled = True
            Exit Sub
        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            ' A long timeout of 85000 ms, compared with 5000 ms on load, leaves room for the
            ' provider to confirm the top-up.
            servicio.Timeout = 85000
            ' The amount comes from the amounts list and is converted with CDbl; the current time
            ' is sent twice, once as a date and once as text such as "14:05:09".
            mensaje = servicio.RecargaTiempoAire(IDPOS, PIN, cbCarrier.Text, CDbl(cbMontos.Text), txtNumero.Text, UsuarioMBP, Date.Now, Date.Now.ToString("HH:mm:ss"), nVenta, "")
            Me.Cursor = Cursors.Default
            ParentObject.Respuesta = mensaje
            Me.Close()
        Catch ex As Exception
            MyMessage("La recarga de tiempo aire no pudo ser procesada correctamente, inténtelo de nuevo" & vbNewLine & vbNewLine & _
                      "Motivo:" & vbNewLine & ex.Message, 4, "Error")
            ' Because the request may have reached the service before the error, the caller is
            ' told to check the outcome instead of being told that the top-up failed.
            ParentObject.Respuesta = "Favor de consultar en su reporte de recargas o en el portal recargas.example si la recarga fue exitosa o no."
            Me.Close()
        End Try

    End Sub

    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click
        ParentObject.Respuesta = "Operación cancelada por el usuario"
        MyMessage("Operación cancelada por el usuario", 1, "Aviso")
        Me.Close()

    End Sub

    ''' <summary>
    ''' Escape cancels the same way the Cancel button does.
    ''' </summary>
    Private Sub frmRecargasTAE_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            ParentObject.Respuesta = "Operación cancelada por el usuario"
            MyMessage("Operación cancelada por el usuario", 1, "Aviso")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, moving focus to the field at
    ''' fault. Example: "55123" passes the empty checks but fails the length test (5 &lt; 10); a
    ''' trimmed number of 10 or more digits passes that test.
    ''' </summary>
    Private Function ValidaDatos() As Boolean
        If String.IsNullOrEmpty(cbCarrier.Text) Then
            MyMessage("Debe de seleccionar al operador de telefonia a la cual se realizara la recarga.", 1, "")
            Return False
        End If
        If String.IsNullOrEmpty(cbMontos.Text) Then
            MyMessage("Debe seleccionar el monto de la recarga", 1, "")
            cbMontos.Focus()
            Return False
        End If
        If String.IsNullOrEmpty(txtNumero.Text) Then
            MyMessage("Debe teclear el número de celular al que se le aplicará la recarga", 1, "")
            txtNumero.Focus()
            Return False
        End If
        If String.IsNullOrEmpty(txtRepNumero.Text) Then
            MyMessage("Debe teclear la confirmación del número de celular al que se le aplicará la recarga", 1, "")
            txtRepNumero.Focus()
            Return False
        End If
        If txtNumero.Text.Trim.Length < 10 Then
            MyMessage("El número debe ser de 10 digitos", 4, "Error")
            txtNumero.Focus()
            Return False
        End If
        ' Compares the untrimmed texts, so a trailing space in only one box counts as a mismatch.
        If (txtNumero.Text = txtRepNumero.Text) = False Then
            MyMessage("La confirmación del número es diferente al número ingresado", 4, "Error")
            txtRepNumero.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each change of carrier text reloads the amounts for that carrier.
    ''' </summary>
    Private Sub cbCarrier_TextChanged(sender As Object, e As EventArgs) Handles cbCarrier.TextChanged
        LlenaMontos(cbCarrier.Text)
    End Sub

    Private Sub LlenaOperadores()
        Dim servicio As TiempoAire.Tae.TiempoAire = New TiempoAire.Tae.TiempoAire()
        cbCarrier.Items.Clear()
        ' Uses the first table of the returned DataSet and its "operador" column.
        Dim dtCarrier As DataTable = servicio.Operadores().Tables(0)
        For Each element In dtCarrier.Rows
            cbCarrier.Items.Add(element("operador"))
        Next
    End Sub

    ''' <summary>
    ''' The service returns the amounts as an XML string, which is deserialized into montorecargas;
    ''' each entry's monto becomes one list item.
    ''' </summary>
    Private Sub LlenaMontos(operador As String)
        Dim servicio As TiempoAire.Tae.TiempoAire = New TiempoAire.Tae.TiempoAire()
        Dim montos As String = servicio.MontosRecargas(operador)
        Dim recargas As montorecargas

        Dim Ser As XmlSerializer = New XmlSerializer(GetType(montorecargas))
        Dim sr As StringReader = New StringReader(montos)
        ' The list is cleared before deserializing, so if parsing throws, no amounts from the
        ' previous carrier remain.
        cbMontos.Items.Clear()
        recargas = Ser.Deserialize(sr)
        For Each montoRecarga In recargas.montos
            cbMontos.Items.Add(montoRecarga.monto)
        Next
    End Sub


    Private Sub BuscaIDPOSyPIN()
        Try
            Dim fl As New StreamReader(ArchivoDLL)
            Dim sLinea As String = ""
            Dim cont As Integer = 0
            Do
                cont += 1
                sLinea = fl.ReadLine
                Select Case cont
                    Case 1
                        IDPOS = Desencripta(sLinea, 777)
                    Case 2
                        PIN = Desencripta(sLinea, 777)
                        Exit Do
                End Select
            Loop Until sLinea Is Nothing
            fl.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Accepts digits and control characters such as Backspace and discards every other keystroke
    ''' typed into the number box.
    ''' </summary>
    Private Sub txtNumero_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNumero.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the same digit-only filter to the confirmation box.
    ''' </summary>
    Private Sub txtRepNumero_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRepNumero.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The button colours follow the mouse: white when idle, LightBlue on hover, SkyBlue while
    ''' pressed, and back to LightBlue on release.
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

    ''' <summary>
    ''' The Cancel button uses the same colour scheme as the Accept button.
    ''' </summary>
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

End Class
