''' <summary>
''' About box (operation ACERCADE): the message box showing the library's title, version and copyright.
''' </summary>
Public Class frmAcerca
    Inherits frmMensaje

    Public Sub New()
        MyBase.New(String.Format("{0}{1}Versión {2}{1}{3}", My.Application.Info.Title, vbCrLf, My.Application.Info.Version, My.Application.Info.Copyright), Funciones.Mensajes.Informativo, "Acerca de " & My.Application.Info.Title)
    End Sub
End Class
