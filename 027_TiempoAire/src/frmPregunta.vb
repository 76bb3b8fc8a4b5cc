''' <summary>
''' Question of Funciones.Question: the message box with the question's picture and the buttons Sí and
''' No; bRespuesta tells whether Sí was pressed (closing the window is No). Boton is the button that
''' Enter presses: 1 Sí, 2 No (the question asked before data are overwritten).
''' </summary>
Public Class frmPregunta
    Inherits frmMensaje

    Public bRespuesta As Boolean = False
    Friend WithEvents cmdNo As Button

    Public Sub New(ByVal Mensaje As String, ByVal Boton As Integer, ByVal Titulo As String)
        MyBase.New(Mensaje, 2, Titulo)
        cmdAceptar.Text = "&Sí"
        cmdAceptar.Left -= 60
        cmdNo = New Button With {.Name = "cmdNo", .Text = "&No", .BackColor = Color.White, .UseVisualStyleBackColor = False, .Font = cmdAceptar.Font,
                                 .Size = cmdAceptar.Size, .Location = New Point(cmdAceptar.Right + 32, cmdAceptar.Top), .TabIndex = 1}
        Me.Controls.Add(cmdNo)
        Me.CancelButton = cmdNo
        Dim predeterminado As Button = If(Boton = 2, cmdNo, cmdAceptar)
        Me.AcceptButton = predeterminado
        Me.ActiveControl = predeterminado
    End Sub

    Private Sub cmdSi_Click(sender As Object, e As EventArgs) Handles cmdAceptar.Click
        bRespuesta = True
    End Sub

    Private Sub cmdNo_Click(sender As Object, e As EventArgs) Handles cmdNo.Click
        Me.Close()
    End Sub
End Class
