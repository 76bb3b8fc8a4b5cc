''' <summary>
''' Drives the 005 login dialog against a new POS database whose cfd_datos row ties it to a new
''' cloud account. The tests then check the dialog's answer string and the local usuarios table.
''' Each test builds its database with Base, opens the dialog with Login, types and clicks through
''' Dialogo, and reads the answer. Stored passwords come from the part's own Encrypta through Clave,
''' so they match what the dialog writes and compares. SinInternet changes a process-wide setting,
''' so it is always undone in a Finally; otherwise later tests would run offline.
''' </summary>
Public Class Part005Tests
    ''' <summary>Permissions of a cloud user with only the given group bit: 15 cashiers, 16 managers.</summary>
    Private Shared Function Grupo(bit As Integer) As String
        ' The result is always 200 characters: bit zeros, a 1 at index bit, then 199 − bit zeros.
        ' For example, Grupo(16) gives 16 zeros, the 1, and 183 zeros.
        Return New String("0"c, bit) & "1" & New String("0"c, 199 - bit)
    End Function

    ''' <summary>A password as the part stores it in usuarios.clave (its own Encrypta).</summary>
    Private Shared Function Clave(texto As String) As String
        ' The form is created and called late-bound, so its type is not needed at compile time. It
        ' is disposed once the encrypted value is taken.
        Dim forma As Object = Activator.CreateInstance(Parte("005_part"))
        Clave = forma.Encrypta(texto, 777)
        forma.Dispose()
    End Function

    ''' <summary>A POS database that logs in against the cloud account of cuenta.</summary>
    Private Shared Function Base(cuenta As String()) As String
        Dim cs = NuevaBase()
        ' Element 0 of the account array is the value that Part006 stores as rfcAzure. The
        ' loginporazure flag of 1 is what every test in this class relies on.
        Inserta(cs, "cfd_datos", "loginporazure", 1, "rfcazure", cuenta(0))
        Return cs
    End Function

    Private Shared Function Login(cs As String) As Dialogo
        Return New Dialogo("005_part", cs, "", Dialogo.Carpeta("banner3.bmp"))
    End Function

    ''' <summary>Points the cloud check (CheckForInternetConnection) at a closed port, or back at the cloud.</summary>
    Private Shared Sub SinInternet(sin As Boolean)
        ' The settings object is reached by reflection and indexed late-bound. It is shared by the
        ' whole process, so the new address reaches every later dialog until it is reset.
        Dim ajustes As Object = GetType(SQLCloudTools).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing)
        ajustes("MyCFD_net_solberix_oficina_SQLiteWeb") = If(sin, "http://127.0.0.1:9/SQLiteWeb.asmx", "http://127.0.0.1:58000/SQLiteWeb.asmx")
    End Sub

    <Fact>
    Public Sub CloudUserIsCachedWithItsPasswordAndGroups()
        Dim cs = Base(NuevaCuenta("ANA", "Secreta", Grupo(16)))
        ' The local row starts with another password, so the later check shows that the cloud
        ' password overwrote it and that no second row was added.
        Inserta(cs, "usuarios", "usuario", "ANA", "clave", Clave("vieja"))
        Dim d = Login(cs)
        Dialogo.Escribe(d.Forma(), "txtName", "ANA")
        Dialogo.Escribe(d.Forma(), "txtPassword", "Secreta")
        Dialogo.Pulsa(d.Forma(), "btnAceptar")
        ' A cloud login answers the user name, then >>, then the group taken from the account's
        ' bit string; bit 16 gives GERENTE.
        Assert.Equal("Ok.ANA>>1,GERENTE;", d.Respuesta())
        Dim usuarios = Tabla(cs, "SELECT clave FROM usuarios WHERE usuario = 'ANA'")
        Assert.Equal(1, usuarios.Rows.Count)
        Assert.Equal(Clave("Secreta"), usuarios.Rows(0)("clave"))
    End Sub

    <Fact>
    Public Sub DefaultUserLogsInAndIsAdded()
        Dim cs = Base(NuevaCuenta("SUP", "SUP", Grupo(15)))
        Dim d = Login(cs)
        Dialogo.Pulsa(d.Forma(), "btnDefault")
        Assert.Equal("Ok.SUP>>1,CAJERO;", d.Respuesta())
        Dim usuarios = Tabla(cs, "SELECT nombre, clave FROM usuarios WHERE usuario = 'SUP'")
        Assert.Equal("SUP", usuarios.Rows(0)("nombre"))
        Assert.Equal(Clave("SUP"), usuarios.Rows(0)("clave"))
    End Sub

    <Fact>
    Public Sub RefusalsAreShownAnUnknownUserIsRemovedCancelAborts()
        Dim cs = Base(NuevaCuenta("ANA", "Secreta", Grupo(16)))
        Inserta(cs, "usuarios", "usuario", "ANA", "clave", Clave("Secreta"))
        Inserta(cs, "usuarios", "usuario", "PEDRO", "clave", Clave("suya"))
        Dim d = Login(cs)
        Dim forma = d.Forma()
        ' Both attempts reuse one form. The first is a wrong password for a cloud user; the second
        ' is a user who exists only locally and not in the cloud account.
        For Each intento In {({"ANA", "otra", "Contraseña incorrecta"}), ({"PEDRO", "suya", "No se encontro usuario"})}
            Dialogo.Escribe(forma, "txtName", intento(0))
            Dialogo.Escribe(forma, "txtPassword", intento(1))
            Dialogo.Pulsa(forma, "btnAceptar")
            Assert.Equal(intento(2), Dialogo.Mensaje(d.Forma(2)))
            d.Forma()
        Next
        Dialogo.Pulsa(forma, "btnCancelar")
        Assert.Equal("ABORTAR", d.Respuesta())
        ' The user refused only for a wrong password keeps the local row, while the user unknown
        ' to the cloud is deleted from usuarios.
        Assert.Equal(1, Tabla(cs, "SELECT usuario FROM usuarios WHERE usuario = 'ANA'").Rows.Count)
        Assert.Equal(0, Tabla(cs, "SELECT usuario FROM usuarios WHERE usuario = 'PEDRO'").Rows.Count)
    End Sub

    <Fact>
    Public Sub OfflineTheStoredPasswordIsChecked()
        Dim cs = Base(NuevaCuenta("ANA", "Secreta", Grupo(16)))
        Inserta(cs, "usuarios", "usuario", "ANA", "clave", Clave("Secreta"))
        Try
            SinInternet(True)
            Dim d = Login(cs)
            Dim forma = d.Forma()
            Dialogo.Escribe(forma, "txtName", "ANA")
            Dialogo.Escribe(forma, "txtPassword", "otra")
            Dialogo.Pulsa(forma, "btnAceptar")
            ' Offline the refusal text differs from the cloud one, which shows that the stored
            ' clave was checked.
            Assert.Equal("El password no coincide", Dialogo.Mensaje(d.Forma(2)))
            d.Forma()
            ' This retry differs from the stored password only in case and is still accepted. The
            ' offline answer has no >> group suffix.
            Dialogo.Escribe(forma, "txtPassword", "secreta")
            Dialogo.Pulsa(forma, "btnAceptar")
            Assert.Equal("Ok.ANA", d.Respuesta())
        Finally
            ' Restored even when an assertion fails, because the setting is shared.
            SinInternet(False)
        End Try
    End Sub

    <Fact>
    Public Sub StoredFingerprintLogsItsUserIn()
        Dim cs = Base(NuevaCuenta("ANA", "Secreta", Grupo(16)))
        Inserta(cs, "usuarios", "usuario", "ANA", "clave", Clave("Secreta"))
        ' Another user's print is stored first, so the match must come from the print's content
        ' and not from the first row.
        Inserta(cs, "usuarioshuella", "usuario", "BETO", "dedo", 1, "huella", Text.Encoding.UTF8.GetBytes("dedo de beto"))
        Inserta(cs, "usuarioshuella", "usuario", "ANA", "dedo", 1, "huella", Text.Encoding.UTF8.GetBytes("dedo de ana"))
        Dim d = Login(cs)
        d.Forma()
        Dialogo.Dedo("dedo de ana")
        Assert.Equal("Ok.ANA>>1,GERENTE;", d.Respuesta())
    End Sub
End Class
