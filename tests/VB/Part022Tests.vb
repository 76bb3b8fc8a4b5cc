''' <summary>
''' Checks that SUBEFLUJO sends a local cash-flow row to the cloud table flujoconcentrado with its
''' guid, device, branch, upper-cased business area, user name and date, sets statusazure to Ok.,
''' and on a resend updates the one cloud row instead of adding another.
''' </summary>
Public Class Part022Tests
    <Fact>
    Public Sub CashFlowRowsGetGuidsAndAreUpsertedIntoTheCloud()
        ' 022 logs in with its own fixed user: that user moves to a new account.
        Dim cuenta = NuevaCuenta("RFC_PLACEHOLDER", "PASSWORD_PLACEHOLDER")
        Dim cs = NuevaBase()
        ' The rfc is stored lower-case here, and the cloud row holds it as the account gives it.
        Inserta(cs, "cfd_datos", "rfcAzure", cuenta(0).ToLower(), "iddispositivo", "DISP-22", "areadenegocio", "a1")
        Inserta(cs, "econfig", "sucursal", "CENTRO")
        Inserta(cs, "usuarios", "usuario", "SUP", "nombre", "Supervisor")
        Dim flujo = Inserta(cs, "flujo", "importe", 150D, "ing_eg", "I", "concepto", "EFE", "fecha", New Date(2017, 3, 1), "hora", "10:00:00",
                            "moneda", "MN", "usuario", "SUP", "usufecha", New Date(2017, 3, 1), "venta", 7, "tipo_cam", 1D, "id_cobdet", 42)
        ' Runs SUBEFLUJO and checks the cloud holds exactly one row, with the local guid and the
        ' given amount.
        Dim enLaNube = Sub(importe As Decimal)
                           Assert.Equal("Ok.", Ejecuta("SUBEFLUJO", cs))
                           Dim local = Tabla(cs, "SELECT guid, statusazure FROM flujo").Rows(0)
                           Assert.Equal("Ok.", local("statusazure"))
                           Dim t = Sesion(cuenta).SQLSelectAsDataTable("SELECT * FROM flujoconcentrado")
                           Assert.Equal(1, t.Rows.Count)
                           Assert.Equal({cuenta(0), local("guid"), "DISP-22", "CENTRO", "A1", "Supervisor", "2017-03-01"},
                                        {t.Rows(0)("rfc"), t.Rows(0)("guid"), t.Rows(0)("dispositivo"), t.Rows(0)("sucursal"), t.Rows(0)("areadenegocio"), t.Rows(0)("nombreusuario"), t.Rows(0)("fecha")})
                           Assert.Equal(importe, CDec(t.Rows(0)("importe")))
                           Assert.Equal(42, CInt(t.Rows(0)("id_cobdet")))
                       End Sub
        enLaNube(150D)
        ' A row sent again (its flag cleared, its amount changed) updates its cloud row.
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        ' Clearing statusazure marks the row for sending again.
        Assert.Equal("Ok.", sql.SQLExec("UPDATE flujo SET statusazure = NULL, importe = 90 WHERE flujo = " & flujo))
        enLaNube(90D)
    End Sub
End Class
