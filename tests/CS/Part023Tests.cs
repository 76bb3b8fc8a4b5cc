/*
 * Tests the background service in 023_My.dll end to end. Arranca creates an AppPath holding
 * interface\menu.html, sets ConnectionString, AppPath and POS on a dynamic instance, then calls
 * Main. Espera polls that day's log until a given text appears. The first test registers a device
 * and queues a query in the cloud, then checks the effects of one full cycle, and the second
 * checks that a failed login only skips the cycle. Both abort the threads tr and tr1 afterwards.
 */
using System;
using System.IO;
using System.Net;
using System.Reflection;
using System.Threading;
using Xunit;

public class Part023Tests
{
    /// <summary>Starts the service on this POS database, its AppPath a new folder with interface\menu.html.</summary>
    static object Arranca(string cs, object pos, out string log)
    {
        var app = Path.Combine(Path.GetTempPath(), "pos023_" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(app, "interface"));
        File.WriteAllText(Path.Combine(app, "interface", "menu.html"), "<html>menu</html>");
        // The log sits in AppPath and is named Log plus today's date as yyyyMMdd plus .txt.
        log = Path.Combine(app, "Log" + DateTime.Now.ToString("yyyyMMdd") + ".txt");

        var tipo = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "023_My.dll")).GetType("MainClass");
        dynamic servicio = Activator.CreateInstance(tipo);
        servicio.ConnectionString = cs;
        servicio.AppPath = app;
        servicio.POS = pos;
        servicio.Main();
        return servicio;
    }

    /// <summary>The log once it holds this text (two minutes at most).</summary>
    static string Espera(string log, string texto)
    {
        // 600 tries of 200 ms give the two minutes, and the loop stops as soon as the file holds
        // the text.
        for (var i = 0; i < 600 && !(File.Exists(log) && File.ReadAllText(log).Contains(texto)); i++)
            Thread.Sleep(200);
        // After a timeout the log is still read and returned, so the caller's assertion reports
        // what it contains.
        return File.ReadAllText(log);
    }

    [Fact]
    public void OneCycleServesTheInterfaceAnswersQueriesAndRunsTheProcessesInOrder()
    {
        // The device logs in with the user that 008 (ENVIAQUERYS) names in its code.
        var rfc = Datos.NuevaCuenta("YOUR_SQLCLOUD_USER", "YOUR_SQLCLOUD_KEY");
        var pos = new filesOnTheWeb.filesOnTheWeb();
        pos.setUrl("http://127.0.0.1:58000", AppDomain.CurrentDomain.BaseDirectory);
        // The device id used below is insertaDispositivo's answer with its first three characters
        // dropped.
        var dispositivo = pos.insertaDispositivo(rfc, "", "Caja 1", "POS", "1").Substring(3);
        var nube = new SQLCloud.SQLCloud();
        nube.StartSQLCloud("YOUR_SQLCLOUD_USER", "YOUR_SQLCLOUD_KEY");
        Assert.Equal("Ok.", nube.SQLExec("UPDATE dispositivos SET productos = 1 WHERE dispositivo = '" + dispositivo + "'"));
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO sqlresult (receptor, sqlquery) VALUES ('" + dispositivo + "', 'SELECT sucursal FROM econfig')"));

        // The local database gets the same cloud user, key, rfc and device id, so the service logs
        // in as the registered device.
        var cs = Datos.NuevaBase();
        var sql = Datos.Conexion(cs);
        sql.Reset();
        sql.CreateInsert("cfd_datos");
        sql.AddField("usuarioAzure", "YOUR_SQLCLOUD_USER");
        sql.AddField("passwordazure", "YOUR_SQLCLOUD_KEY");
        sql.AddField("rfcAzure", rfc);
        sql.AddField("iddispositivo", dispositivo);
        sql.AddField("almacen", 0);
        Assert.Equal("Ok.", sql.Exec());
        Assert.Equal("Ok.", sql.SQLExec("INSERT INTO econfig (sucursal) VALUES ('CENTRO')"));

        dynamic servicio = Arranca(cs, pos, out var log);
        try
        {
            // ENVIACOBRANZA is the last expected step, so waiting for it means the whole cycle has
            // been logged before the checks below.
            var texto = Espera(log, "ENVIACOBRANZA");
            // The service serves the interface folder on port 54000, separate from the 58000 URL
            // given to filesOnTheWeb.
            Assert.Equal("<html>menu</html>", new WebClient().DownloadString("http://127.0.0.1:54000/menu.html"));
            Assert.Contains("<sucursal>CENTRO</sucursal>", nube.SQLSelectAsDataTable("SELECT sqlresult FROM sqlresult").Rows[0][0].ToString());
            Assert.NotNull(nube.SQLSelectAsDataTable("SELECT ultimaconexion FROM dispositivos").Rows[0][0]);
            Assert.False(Convert.IsDBNull(sql.SQLTable("SELECT servicelasttime FROM econfig", cs).Rows[0][0]));
            // The products flag brings DESCARGASKUS; each process's answer is logged and the cycle goes on.
            var pasos = new[] { "Iniciando servicio", "Eliminando archivos temporales", "DESCARGASKUS no esta registrado", "Enviando ventas a Azure",
                "Recuperando mensajes", "Descargando upgrades", "Subiendo movimientos de inventario", "ENVIACOBRANZA no esta registrado" };
            var desde = 0;
            foreach (var paso in pasos)
            {
                // Each search starts where the previous step was found, so the steps must appear
                // in this order.
                desde = texto.IndexOf(paso, desde);
                Assert.True(desde >= 0, paso + " falta en el registro:\n" + texto);
            }
            // The cycle must not run DESCARGAVENTAS.
            Assert.DoesNotContain("DESCARGAVENTAS", texto);
        }
        finally
        {
            // Both service threads keep looping, so they are aborted here or they would outlive
            // the test.
            servicio.tr.Abort();
            servicio.tr1.Abort();
        }
    }

    [Fact]
    public void AFailedCloudLoginSkipsTheCycleAndTheServiceGoesOn()
    {
        var cs = Datos.NuevaBase();
        // The NADIE credentials are meant to make the cloud login fail.
        Assert.Equal("Ok.", Datos.Conexion(cs).SQLExec("INSERT INTO cfd_datos (usuarioAzure, passwordazure, almacen) VALUES ('NADIE', 'x', 0)"));
        dynamic servicio = Arranca(cs, null, out var log);
        try
        {
            Assert.Contains("Error en servicio", Espera(log, "Error en servicio"));
            // The sync thread waits for the next cycle instead of ending.
            Assert.False(servicio.tr.Join(2000));
        }
        finally
        {
            servicio.tr.Abort();
            servicio.tr1.Abort();
        }
    }
}
