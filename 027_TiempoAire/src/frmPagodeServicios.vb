Imports System.Drawing.Drawing2D

''' <summary>
''' Form for paying a service. The provider list is loaded at construction, and picking a provider
''' fills the SKU. The POS credentials are read from a file, and on submit the payment is sent.
''' Every exit path shown writes its outcome text into ParentObject.Respuesta.
''' </summary>
Public Class frmPagodeServicios
    Public ParentObject As Servicios
    ''' <summary>
    ''' IDPOS and PIN are Public so that the registration dialogs, which receive Me, can set them.
    ''' After those dialogs, the value "Salir" in IDPOS is read as the signal to abort.
    ''' </summary>
    Public IDPOS As String = ""
    Public PIN As String = ""
    ''' <summary>
    ''' Path of the file whose first two lines hold the encoded IDPOS and PIN. It is also handed to
    ''' the recovery and registration forms.
    ''' </summary>
    Dim ArchivoDLL As String = ""
    Private nVenta As Integer
    Dim UsuarioMBP As String

    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Paints a vertical gradient over the client area after base painting. It returns early when
    ''' the height or width is zero, because a LinearGradientBrush cannot be built from an empty
    ''' rectangle.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim r As Rectangle = New Rectangle(New Point(0, 0), Me.ClientSize)

        If (r.Height = 0 Or r.Width = 0) Then
            Return
        End If

        Dim brush1 As New LinearGradientBrush(r, Color.DodgerBlue, Color.LightBlue, LinearGradientMode.Vertical)

        e.Graphics.FillRegion(brush1, New Region(r))
    End Sub

    ''' <summary>
    ''' Working constructor. txtSKU is disabled because its value comes only from LlenaSKU.
    ''' LlenaServicios runs here, before Load, so the provider combo is already filled when the form
    ''' appears.
    ''' </summary>
    Public Sub New(ByVal PO As Servicios, sArchivoDLL As String, Venta As Integer, Usuario As String)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ParentObject = PO
        ArchivoDLL = sArchivoDLL
        nVenta = Venta
        UsuarioMBP = Usuario
        txtSKU.Enabled = False
        LlenaServicios()


    End Sub

    ''' <summary>
    ''' The browser failing to load is ignored so the form still opens. If either credential is
    ''' empty, the user is asked two questions. Yes to the first opens recovery. No opens a second
    ''' prompt: yes starts registration, and no cancels the operation and closes the form.
    ''' </summary>
    Private Sub frmPagodeServicios_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            Dim oPagosServicios As New PagoServicios.PagosServicios
            ' 120000 ms is a two-minute limit on the service call.
            oPagosServicios.Timeout = 120000
            wbMensajes.ScriptErrorsSuppressed = True
            wbMensajes.Navigate(oPagosServicios.URLdeServicio())
        Catch ex As Exception

        End Try


        BuscaIDPOSyPIN()

        If IDPOS = "" Or PIN = "" Then
            If Question("Su punto de venta aún no esta registrado." & vbCrLf &
       "Cuenta con datos que se le enviaron por correo electrónico para poder configurar los puntos de venta adicionales", 1, "") Then
                Dim MiRecuperaIDPOS = New frmRecuperaIDPOS(Me, ArchivoDLL) With {.StartPosition = FormStartPosition.CenterScreen}
                MiRecuperaIDPOS.ShowDialog()
                ' Only "Salir" closes the form here. Any other value leaves it open with whatever
                ' IDPOS and PIN the dialog set.
                If IDPOS = "Salir" Then
                    ParentObject.Respuesta = "No fue posible realizar la operación"
                    Close()
                End If

            Else
                If Question("Desea realizar el proceso de alta del punto de venta", 1, "") Then

                    Dim MiAltaPDV = New frmAltaPDV(Me, ArchivoDLL) With {.StartPosition = FormStartPosition.CenterScreen}
                    MiAltaPDV.ShowDialog()
                    If IDPOS = "Salir" Then
                        ParentObject.Respuesta = "No fue posible realizar la operación"
                        Close()
                    End If
                Else
                    ParentObject.Respuesta = "Operación cancelada por el usuario"
                    Close()
                End If


            End If

        End If
    End Sub


    ''' <summary>
    ''' The button is disabled first so a second click cannot resend while the call runs. It is
    ''' re-enabled on a validation failure or an exception.
    ''' </summary>
    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click

        Dim oPagosServicios As New PagoServicios.PagosServicios
        cmdAceptar.Enabled = False

        If Not ValidaDatos() Then

            cmdAceptar.Enabled = True
            Exit Sub

        End If
        Try
            Me.Cursor = Cursors.WaitCursor
            oPagosServicios.Timeout = 120000
            ' CDbl throws on non-numeric text, which ends in the Catch below. Date.Now is sent
            ' twice: once as a date and once as a 24-hour "HH:mm:ss" string, for example 14:05:09.
            ParentObject.Respuesta = oPagosServicios.PagoServicios(IDPOS, PIN, Me.txtSKU.Text, Me.cbProveed.Text, CDbl(txtMonto.Text.Trim), txtReferencia.Text.Trim, UsuarioMBP, Date.Now, Date.Now.ToString("HH:mm:ss"), nVenta, "")
            Me.Cursor = Cursors.Default
            Me.Close()


        Catch ex As Exception
            ' The form stays open so the user can press Aceptar again.
            MyMessage("La recarga de tiempo aire no pudo ser procesada correctamente, inténtelo nuevamente dando clic en el botón Aceptar" & vbCrLf & vbCrLf &
                                 "Motivo:" & vbCrLf & ex.Message, 4, "Error")

            cmdAceptar.Enabled = True

        End Try
    End Sub
    ''' <summary>
    ''' Checks run in order and stop at the first failure, focusing the offending control. Emptiness
    ''' is tested before the comparison. For example, referencia "123" with confirmación "124"
    ''' passes every emptiness check and fails only the final case-sensitive match.
    ''' </summary>
    Private Function ValidaDatos() As Boolean

        If String.IsNullOrEmpty(Me.cbProveed.Text) Then
            MyMessage("Debe de seleccionar al proveedor del servicio.", 1, "")
            Me.cbProveed.Focus()
            Return False

        End If
        If String.IsNullOrEmpty(txtReferencia.Text) Then
            MyMessage("Debe ingresar la referencia", 1, "")
            txtReferencia.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(txtConfirmacion.Text) Then
            MyMessage("Debe ingresar la confirmación de la referencia", 1, "")
            txtConfirmacion.Focus()
            Return False
        End If
        If String.IsNullOrEmpty(txtMonto.Text) Then
            MyMessage("Debe ingresar el monto a pagar.", 1, "")
            txtMonto.Focus()
            Return False
        End If
        ' The user cannot type in txtSKU, so an empty value means no SKU was filled for the chosen
        ' provider.
        If String.IsNullOrEmpty(txtSKU.Text) Then
            MyMessage("Debe ingresar el SKU del servicio", 1, "")
            txtSKU.Focus()
            Return False
        End If
        If txtReferencia.Text <> txtConfirmacion.Text Then
            MyMessage("La confirmación es diferente a la referencia ingresada", 4, "Error")
            txtConfirmacion.Focus()
            Return False
        End If
        Return True

    End Function


    ''' <summary>
    ''' Fires on every text change, including typed characters, so each change makes a service call
    ''' for the current text.
    ''' </summary>
    Private Sub cbProveed_TextChanged(sender As Object, e As EventArgs) Handles cbProveed.TextChanged
        LlenaSKU(Me.cbProveed.Text)
    End Sub

    Private Sub LlenaServicios()
        Dim oPagosServicios As New PagoServicios.PagosServicios
        ' Only the first table is used. Each row's "servicio" column becomes one combo item.
        Dim nDT = oPagosServicios.Servicios().Tables(0)

        Me.cbProveed.Items.Clear()

        For Each nRow In nDT.Rows
            Me.cbProveed.Items.Add(nRow("servicio"))
        Next

    End Sub

    Private Sub LlenaSKU(servicio As String)
        Dim oPagosServicios As New PagoServicios.PagosServicios
        txtSKU.Text = oPagosServicios.SKUServicios(servicio)
    End Sub

    ''' <summary>
    ''' Cancel and Escape both set the same Respuesta before closing.
    ''' </summary>
    Private Sub cmdCancelar_Click(sender As Object, e As EventArgs) Handles cmdCancelar.Click

        ParentObject.Respuesta = "Operación cancelada por el usuario"
        MyMessage("Operación cancelada por el usuario", 1, "Aviso")
        Me.Close()

    End Sub

    Private Sub Form1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then  'If escape hitted
            ParentObject.Respuesta = "Operación cancelada por el usuario"
            MyMessage("Operación cancelada por el usuario", 1, "Aviso")
            Me.Close()
        End If

    End Sub

    Private Sub BuscaIDPOSyPIN()
        Try

            Dim key = 777
            Dim objReader As New IO.StreamReader(ArchivoDLL)
            Dim Linea As String = ""
            Dim x As Integer = 0

            Do
                x = x + 1
                Linea = objReader.ReadLine()

                Select Case x
                    Case 1
                        IDPOS = Desencripta(Linea, key)
                    Case 2
                        PIN = Desencripta(Linea, key)
                        Linea = Nothing
                End Select
            Loop While Linea IsNot Nothing
            objReader.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Button feedback: white at rest, LightBlue on hover and after release, SkyBlue while pressed.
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
    ''' Same color scheme as Aceptar, applied to Cancelar.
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
