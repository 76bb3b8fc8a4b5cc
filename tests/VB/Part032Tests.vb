Imports System.Windows.Forms

Public Class Part032Tests
    <Fact>
    Public Sub ShowsTextTitleAndIconOfItsParametersOrTheirDefaults()
        ' The folder passed as the application path holds these three images, in this order.
        Dim appPath = Dialogo.Carpeta("Info.png", "Question.png", "Error.png")
        ' The first case sets every parameter, and Imagen=4 shows Error. The second sets only the
        ' message, so the title defaults to Mensaje and the image to Info.
        For Each caso In {({"?Mensaje=Sin papel?Titulo=Impresora?Imagen=4", "Sin papel", "Impresora", "3"}),
                          ({"?Mensaje=Venta guardada", "Venta guardada", "Mensaje", "1"})}
            Dim d As New Dialogo("032_My", NuevaBase(), caso(0), appPath)
            Dim forma = d.Forma()
            Assert.Equal(caso(1), Dialogo.En(forma, Function() Dialogo.Campo(forma, "txtMensaje").Text))
            Assert.Equal(caso(2), Dialogo.En(forma, Function() forma.Text))
            ' The i-th image of the folder is i pixels wide: 1 Info, 3 Error.
            Assert.Equal(CInt(caso(3)), Dialogo.En(forma, Function() CType(Dialogo.Campo(forma, "ptbImagen"), PictureBox).Image.Width))
            Dialogo.Pulsa(forma, "btnAceptar")
            ' Accepting closes the dialog with an empty answer.
            Assert.Equal("", d.Respuesta())
        Next
    End Sub
End Class
