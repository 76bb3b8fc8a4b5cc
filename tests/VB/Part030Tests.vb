''' <summary>TOUCHDESCUENTO (030): a supervisor authorises a discount for the touch terminal.</summary>
Public Class Part030Tests
    Inherits Ventanas
    Implements IDisposable

    ''' <summary>
    ''' cs is initialised per instance, so each test gets a fresh database.
    ''' </summary>
    Private ReadOnly cs As String = NuevaBase()

    Public Sub New()
        ServidorWeb()
        ' The stored password is Secreto while the login types secreto, and that login is still
        ' accepted.
        Inserta(cs, "usuarios", "usuario", "GER", "clave", Cifra("Secreto"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CierraTodo()
    End Sub

    ''' <summary>A password as usuarios.clave holds it (030's own Encrypta).</summary>
    Shared Function Cifra(clave As String) As String
        ' An instance of the 030 form is created only to reach its Encrypta through late binding,
        ' and is disposed afterwards.
        Using forma = CType(Activator.CreateInstance(Parte("030_part")), IDisposable)
            Return CObj(forma).Encrypta(clave, 777)
        End Using
    End Function

    <Fact>
    Public Sub SupervisorWithTheRightPasswordAndAPercentIsAccepted()
        Dim proceso = Arranca("TOUCHDESCUENTO", cs)
        Dim f = Ventana("030_part")
        ' txtName takes the user and the password separated by a space.
        Escribe(f, "txtName", "GER secreto")
        Escribe(f, "txtPorcentaje", "12.5")
        Pulsa(f, "btnDefault")
        ' 12.5 comes back after the user and a semicolon, formatted with two decimals.
        Assert.Equal("GER;12.50", proceso.Result)
    End Sub

    <Fact>
    Public Sub WrongUserPasswordPercentOrPermissionIsRefusedAndCancelAnswersCancelado()
        ' The usuventas row for GER is set before the cases. The last case, 100, passes the range
        ' checks and is refused for lack of permission.
        Inserta(cs, "usuventas", "usuario", "GER", "descuento", 1)
        Dim proceso = Arranca("TOUCHDESCUENTO", cs)
        Dim f = Ventana("030_part")
        For Each caso In {({"NADIE x", "10", "no existe"}), ({"GER mala", "10", "Password incorrecto"}), ({"GER secreto", "0", "mayor a 0"}),
                          ({"GER secreto", "100.5", "mayores al 100%"}), ({"GER secreto", "100", "No tiene permiso"})}
            Escribe(f, "txtName", caso(0))
            Escribe(f, "txtPorcentaje", caso(1))
            Pulsa(f, "btnDefault")
            ' Each refusal shows a message that is answered with OK, which leaves the same window
            ' open for the next case.
            Assert.Contains(caso(2), Responde("OK"))
        Next
        Pulsa(f, "btnCancelar")
        Assert.Equal("CANCELADO", proceso.Result)
    End Sub

    <Fact>
    Public Sub AFingerprintOfAKnownUserAuthorisesThePercentTyped()
        Inserta(cs, "usuarioshuella", "usuario", "GER", "huella", Text.Encoding.UTF8.GetBytes("dedo de GER"))
        Dim proceso = Arranca("TOUCHDESCUENTO", cs)
        Dim f = Ventana("030_part")
        Escribe(f, "txtPorcentaje", "0")
        ' GER's fingerprint stands in for typing a name, yet 0% is still refused.
        Dialogo.Dedo("dedo de GER")
        Assert.Contains("mayor a 0", Responde("OK"))
        Escribe(f, "txtPorcentaje", "5")
        Dialogo.Dedo("dedo de GER")
        Assert.Equal("GER;5.00", proceso.Result)
    End Sub
End Class
