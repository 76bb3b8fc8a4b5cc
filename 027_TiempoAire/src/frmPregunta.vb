''' <summary>
''' Question of Funciones.Question: the text with Sí and No buttons; bRespuesta tells which one was
''' pressed (closing the window is No). Boton is the button that Enter presses: 1 Sí, 2 No (the
''' question before data are overwritten).
''' </summary>
Public Class frmPregunta
    Public bRespuesta As Boolean = False

    Public Sub New(ByVal Mensaje As String, ByVal Boton As Integer, ByVal Titulo As String)
        InitializeComponent()
        Me.Text = Titulo
        lblMensaje.Text = Mensaje
        ptbImagen.Image = frmMensaje.Icono(2)
        Dim predeterminado = If(Boton = 2, cmdNo, cmdSi)
        Me.AcceptButton = predeterminado
        Me.ActiveControl = predeterminado
        frmMensaje.Acomoda(Me, lblMensaje, cmdSi, cmdNo)
    End Sub

    Private Sub cmdSi_Click(sender As Object, e As EventArgs) Handles cmdSi.Click
        bRespuesta = True
        Me.Close()
    End Sub

    Private Sub cmdNo_Click(sender As Object, e As EventArgs) Handles cmdNo.Click
        bRespuesta = False
        Me.Close()
    End Sub
End Class
