' Stand-in for BUSCAPRODUCTOSTOUCH, the POS host's product search that the touch terminal (019) runs
' on the Down key; the host's process is not in this tree. MyParameters is the query to run on the
' POS database (articulo, descrip, precio1); its rows are listed by description and the answer is
' the articulo of the chosen one ("" when none is chosen).
Public Class MainClass
    Inherits Form

    Public ConnectionString As String = ""
    Public MyParameters As String = ""
    Public ReturnValue As String = ""
    Private ReadOnly lstProductos As New ListBox With {.Name = "lstProductos", .Dock = DockStyle.Fill}
    Private WithEvents btnElegir As New Button With {.Name = "btnElegir", .Text = "Elegir", .Dock = DockStyle.Bottom}

    Public Sub Main()
        Text = "Buscar productos"
        Controls.Add(lstProductos)
        Controls.Add(btnElegir)
        lstProductos.DisplayMember = "descrip"
        lstProductos.ValueMember = "articulo"
        lstProductos.DataSource = New SQLCloud.SQLServerTools().SQLTable(MyParameters, ConnectionString)
        AcceptButton = btnElegir
        ShowDialog()
    End Sub

    Private Sub btnElegir_Click(sender As Object, e As EventArgs) Handles btnElegir.Click
        If lstProductos.SelectedIndex >= 0 Then ReturnValue = lstProductos.SelectedValue
        Close()
    End Sub
End Class
