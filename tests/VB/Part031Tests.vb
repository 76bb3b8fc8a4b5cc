Imports System.Globalization

Public Class Part031Tests
    ''' <summary>The store database that 031 reaches by each IP of table ips (port 1400), shared by all runs.</summary>
    Private Const Tienda As String = "Data Source=127.0.0.1,1400;Initial Catalog=C:\MyBusinessDatabase\MyBusinessPOS2012.mdf;User ID=sa;Password=pos"

    <Fact>
    Public Sub UnreachableStoreIsReportedAndTheNextStoresStillCompared()
        ' A unique mark keeps this run's store names apart from rows that other runs leave in the
        ' shared store database.
        Dim marca = Guid.NewGuid().ToString("N")
        Dim cs = NuevaBase()
        ' Nothing listens on 127.0.0.2: that store can't be reached.
        Inserta(cs, "ips", "ip", "127.0.0.2", "unidaddenegocio", "CAIDA" & marca, "dispositivo", "D0")
        Inserta(cs, "ips", "ip", "127.0.0.1", "unidaddenegocio", "IGUAL" & marca, "dispositivo", "D1")
        Inserta(cs, "ips", "ip", "127.0.0.1", "unidaddenegocio", "DIFERENTE" & marca, "dispositivo", "D2")
        ' One completed sale goes into the store database, and its key is kept so that the sale
        ' can be deleted afterwards.
        Dim venta = Inserta(Tienda, "ventas", "f_emision", New Date(2016, 10, 4), "estado", "CO", "ticket", 1, "importe", 100D, "impuesto", 16D)
        Try
            ' The store's total for that day can include sales from other runs, so it is read back
            ' rather than assumed.
            Dim total = CDec(Tabla(Tienda, "SELECT SUM(importe + impuesto) FROM ventas WHERE f_emision = '20161004' AND estado = 'CO' AND ticket = 1").Rows(0)(0))
            Dim nube = Sesion(NuevaCuenta("usuario@correo.example", "SQLCLOUD_PASSWORD_PLACEHOLDER"))
            ' D1 gets the store's total and D2 that total plus 1, so only DIFERENTE differs.
            ' InvariantCulture keeps a decimal point in the SQL.
            Assert.Equal("Ok.", nube.SQLExec(String.Format(CultureInfo.InvariantCulture, "INSERT INTO ventas VALUES ('2016-10-04', 'D1', {0}), ('2016-10-04', 'D2', {1})", total, total + 1)))

            Dim impreso = Salida(Sub() Assert.Equal("", Ejecuta("031_My", cs)))

            Assert.Contains("No se pudo conectar a: CAIDA" & marca, impreso)
            Assert.Contains("Se detecto diferencia en: DIFERENTE" & marca, impreso)
            ' A store whose totals match is not printed.
            Assert.DoesNotContain("IGUAL" & marca, impreso)
        Finally
            Dim sql As New SQLServerTools
            sql.SetConnection(Tienda)
            sql.SQLExec("DELETE FROM ventas WHERE venta = " & venta)
        End Try
    End Sub
End Class
