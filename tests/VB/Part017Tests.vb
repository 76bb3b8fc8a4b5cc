''' <summary>
''' Checks the 017 user picker. The user name and password are typed together in txtName, separated
''' by a space. The dialog answers the user name, an empty string on cancel, or the user whose
''' stored fingerprint matches.
''' </summary>
Public Class Part017Tests
    ''' <summary>A user ANA whose password the part's own Encrypta stored, and fingerprints of BETO and ANA.</summary>
    Private Shared Function Base() As String
        Dim cs = NuevaBase()
        Dim forma As Object = Activator.CreateInstance(Parte("017_part"))
        Inserta(cs, "usuarios", "usuario", "ANA", "nombre", "Ana", "clave", forma.Encrypta("Secreta", 777))
        forma.Dispose()
        ' Another user's print comes first, so a match must depend on the print's content.
        Inserta(cs, "usuarioshuella", "usuario", "BETO", "dedo", 1, "huella", Text.Encoding.UTF8.GetBytes("dedo de beto"))
        Inserta(cs, "usuarioshuella", "usuario", "ANA", "dedo", 1, "huella", Text.Encoding.UTF8.GetBytes("dedo de ana"))
        Return cs
    End Function

    <Fact>
    Public Sub UserAndPasswordGiveTheUserWrongOnesAreRefusedCancelGivesNothing()
        Dim cs = Base()
        Dim d As New Dialogo("017_part", cs)
        Dim forma = d.Forma()
        For Each intento In {"ANA otra", "NADIE Secreta"}
            Dialogo.Escribe(forma, "txtName", intento)
            Dialogo.Pulsa(forma, "btnDefault")
            ' A wrong password and an unknown user give different messages, and the same form is
            ' reused for both attempts.
            Assert.Equal(If(intento = "ANA otra", "Password incorrecto", "El usuario indicado no existe"), Dialogo.Mensaje(d.Forma(2)))
            d.Forma()
        Next
        Dialogo.Pulsa(forma, "btnCancelar")
        ' Cancel answers an empty string rather than any user.
        Assert.Equal("", d.Respuesta())

        d = New Dialogo("017_part", cs)
        Dialogo.Escribe(d.Forma(), "txtName", "ANA secreta")
        Dialogo.Pulsa(d.Forma(), "btnDefault")
        ' A password that differs from the stored one only in case is accepted.
        Assert.Equal("ANA", d.Respuesta())
    End Sub

    <Fact>
    Public Sub StoredFingerprintGivesItsUser()
        Dim d As New Dialogo("017_part", Base())
        d.Forma()
        Dialogo.Dedo("dedo de ana")
        Assert.Equal("ANA", d.Respuesta())
    End Sub
End Class
