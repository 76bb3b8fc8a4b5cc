' Stand-in for COBROTOUCH, the POS host's payment screen that the touch terminal (019) runs at
' checkout; the host's process is not in this tree. MyParameters is the total to charge; the cash
' received is typed (the total by default). The answer is the payments as "concept,amount;..."
' (EFE cash received, CAM the change handed back), or "" when the charge is abandoned (window closed,
' or less than the total received).
Public Class MainClass
    Inherits Form

    Public MyParameters As String = ""
    Public ReturnValue As String = ""
    Private ReadOnly txtRecibido As New TextBox With {.Name = "txtRecibido", .Dock = DockStyle.Top}
    Private WithEvents btnCobrar As New Button With {.Name = "btnCobrar", .Text = "Cobrar", .Dock = DockStyle.Bottom}

    Public Sub Main()
        Text = "Cobrar " & MyParameters
        txtRecibido.Text = MyParameters
        Controls.Add(txtRecibido)
        Controls.Add(btnCobrar)
        AcceptButton = btnCobrar
        ShowDialog()
    End Sub

    Private Sub btnCobrar_Click(sender As Object, e As EventArgs) Handles btnCobrar.Click
        Dim gf As New SQLCloud.GlobalFunctions
        Dim total As Decimal = gf.Val2(MyParameters)
        Dim recibido As Decimal = gf.Val2(txtRecibido.Text)
        If recibido >= total Then
            ReturnValue = "EFE," & recibido & If(recibido > total, ";CAM," & (recibido - total), "")
        End If
        Close()
    End Sub
End Class
