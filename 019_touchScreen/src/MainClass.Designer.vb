Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents SplitContainer1 As New System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As New System.Windows.Forms.SplitContainer
    Friend WithEvents Web1 As New System.Windows.Forms.WebBrowser
    Friend WithEvents Web2 As New System.Windows.Forms.WebBrowser
    Friend WithEvents Panel1 As New System.Windows.Forms.Panel
    Friend WithEvents txtProducto As New System.Windows.Forms.TextBox
    Friend WithEvents txtTotal As New System.Windows.Forms.TextBox
    Friend WithEvents Label1 As New System.Windows.Forms.Label
    Friend WithEvents lblMensajes As New System.Windows.Forms.Label
    Friend WithEvents dgv As New System.Windows.Forms.DataGridView

End Class
