''' <summary>
''' Message box of Funciones.MyMessage: the text, the picture of its image code (Funciones.Mensajes:
''' 1 information, 2 question, 4 error) and an Aceptar button that closes it.
''' </summary>
Public Class frmMensaje

    Public Sub New(ByVal Mensaje As String, ByVal Imagen As Integer, ByVal Titulo As String)
        InitializeComponent()
        Me.Text = Titulo
        lblMensaje.Text = Mensaje
        Select Case Imagen
            Case 2 : ptbImagen.Image = SystemIcons.Question.ToBitmap()
            Case Funciones.Mensajes.Error : ptbImagen.Image = SystemIcons.Error.ToBitmap()
            Case Else : ptbImagen.Image = SystemIcons.Information.ToBitmap()
        End Select
        ' The text may take several lines: the button goes under it and the form fits them.
        cmdAceptar.Top = Math.Max(lblMensaje.Bottom, ptbImagen.Bottom) + 16
        Me.ClientSize = New Size(Math.Max(Me.ClientSize.Width, lblMensaje.Right + 12), cmdAceptar.Bottom + 12)
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        Me.Close()
    End Sub
End Class
