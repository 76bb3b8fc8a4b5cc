Partial Class MainClass
    Inherits System.Windows.Forms.Form

    Friend WithEvents VerificationControl As New DPFP.Gui.Verification.VerificationControl
    Friend WithEvents lblName As New System.Windows.Forms.Label
    Friend WithEvents lblPorcentaje As New System.Windows.Forms.Label
    Friend WithEvents txtName As New System.Windows.Forms.TextBox
    Friend WithEvents btnDefault As New System.Windows.Forms.Button
    Friend WithEvents btnCancelar As New System.Windows.Forms.Button
    Friend WithEvents txtPorcentaje As New System.Windows.Forms.TextBox

End Class
