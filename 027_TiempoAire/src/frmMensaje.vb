''' <summary>
''' Message box of Funciones.MyMessage: the text, the picture of its image code (Funciones.Mensajes:
''' 1 information, 2 question, 4 error) and an Aceptar button that closes it.
''' </summary>
Public Class frmMensaje

    Public Sub New(ByVal Mensaje As String, ByVal Imagen As Integer, ByVal Titulo As String)
        InitializeComponent()
        Me.Text = Titulo
        lblMensaje.Text = Mensaje
        ptbImagen.Image = Icono(Imagen)
        Acomoda(Me, lblMensaje, cmdAceptar)
    End Sub

    Friend Shared Function Icono(ByVal Imagen As Integer) As Image
        Select Case Imagen
            Case 2 : Return SystemIcons.Question.ToBitmap()
            Case Funciones.Mensajes.Error : Return SystemIcons.Error.ToBitmap()
            Case Else : Return SystemIcons.Information.ToBitmap()
        End Select
    End Function

    ''' <summary>Puts the buttons under the text, which may take several lines, and fits the form to them.</summary>
    Friend Shared Sub Acomoda(ByVal f As Form, ByVal texto As Label, ByVal ParamArray botones() As Button)
        Dim y = Math.Max(texto.Bottom, 44) + 16
        For Each b In botones
            b.Top = y
        Next
        f.ClientSize = New Size(Math.Max(f.ClientSize.Width, texto.Right + 12), y + botones(0).Height + 12)
    End Sub

    Private Sub cmdAceptar_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        Me.Close()
    End Sub
End Class
