Public Class SQLCloudTests
    <Fact>
    Public Sub RefusedLoginLeavesTheReasonAndWritesNothing()
        Dim cuenta = NuevaCuenta()
        Dim s As New SQLCloud.SQLCloud
        ' The password "otra" is not the one NuevaCuenta stored (by default "clave"), so this
        ' login is refused.
        s.StartSQLCloud(cuenta(1), "otra")
        Assert.NotEqual("", s.errorMensaje())
        Assert.Equal(s.errorMensaje(), s.MensajeError())
        ' With the login refused, no account is set, and the insert below must not answer "Ok.".
        Assert.Equal("", s.getAccount())
        Assert.NotEqual("Ok.", s.SQLExec("INSERT INTO reportes (reporte) VALUES ('KARDEX')"))
        ' A second login on the same object, with the right password, clears the earlier error.
        ' The count of zero shows that the refused insert wrote nothing.
        s.StartSQLCloud(cuenta(1), cuenta(2))
        Assert.Equal("", s.errorMensaje())
        Assert.Equal(cuenta(0), s.getAccount())
        Assert.Equal(0, s.SQLSelectAsDataTable("SELECT * FROM reportes").Rows.Count)
    End Sub

    <Fact>
    Public Sub BadSqlAnswersNothingAndJoinsKeepTheirRepeatedColumns()
        Dim s = Sesion(NuevaCuenta())
        ' A query on a missing table answers Nothing rather than an empty table, and the table's
        ' name appears in the error.
        Assert.Null(s.SQLSelectAsDataTable("SELECT * FROM noexiste"))
        Assert.Contains("noexiste", s.errorMensaje())
        s.Reset()
        s.CreateInsert("traspasos")
        ' The quotes inside the value must reach the row unchanged.
        s.AddField("observ", "salida 'A'")
        s.AddField("costo", 10.5)
        Assert.Equal("Ok.", s.Exec())
        ' The join below finds a row only if the traspasos row just inserted got id 1.
        Assert.Equal("Ok.", s.SQLExec("INSERT INTO partidastraspasos (idTraspaso, observ, costo) VALUES (1, 'linea', 2)"))
        ' Both tables have observ and costo, and selecting both with * names the second table's
        ' copies with a suffix of 1. So costo1 holds the detail's 2, while observ and costo keep
        ' the header's values.
        Dim t = s.SQLSelectAsDataTable("SELECT traspasos.*, partidastraspasos.* FROM partidastraspasos INNER JOIN traspasos On traspasos.id = partidastraspasos.idTraspaso")
        Assert.Equal("", s.errorMensaje())
        Assert.Equal("salida 'A'", t.Rows(0)("observ"))
        Assert.Equal(10.5D, CDec(t.Rows(0)("costo")))
        Assert.Equal(2D, CDec(t.Rows(0)("costo1")))
    End Sub
End Class

Public Class Part024Tests
    <Fact>
    Public Sub QueuedStockIsUpsertedIntoTheCloudAndTheQueueEmptied()
        Dim cuenta = NuevaCuenta()
        Dim cs = NuevaBase()
        ' The process logs in with the account written to cfd_datos. The rfc is stored in lower
        ' case, yet the cloud row must carry it in the upper case that NuevaCuenta gave.
        Inserta(cs, "cfd_datos", "usuarioAzure", cuenta(1), "passwordazure", cuenta(2), "rfcAzure", cuenta(0).ToLower(), "iddispositivo", "DISP-24")
        Inserta(cs, "econfig", "sucursal", "CENTRO")
        Inserta(cs, "prods", "articulo", "A1", "descrip", "Agua")
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        ' The second count of the article replaces the first in the cloud.
        For Each existencia In {12D, 5D}
            ' One batch sets the stock and queues A1. The first pass sets 12 and the second sets
            ' 5.
            Assert.Equal("Ok.", sql.SQLExec("UPDATE prods SET existencia = " & existencia & "; INSERT INTO articulosServicio (articulo) VALUES ('A1')"))
            Assert.Equal("Ok.", Ejecuta("SUBEEXISTENCIA", cs))
            Assert.Equal(0, Tabla(cs, "SELECT * FROM articulosServicio").Rows.Count)
            Dim t = Sesion(cuenta).SQLSelectAsDataTable("SELECT * FROM existenciadispositivo")
            ' There is still one row after the second pass, because the article's row is replaced
            ' rather than added, and existencia follows the last count.
            Assert.Equal(1, t.Rows.Count)
            Assert.Equal({cuenta(0), "DISP-24", "CENTRO", "A1", "Agua"}, {t.Rows(0)("rfc"), t.Rows(0)("dispositivo"), t.Rows(0)("sucursal"), t.Rows(0)("sku"), t.Rows(0)("descripcion")})
            Assert.Equal(existencia, CDec(t.Rows(0)("existencia")))
        Next
    End Sub
End Class
