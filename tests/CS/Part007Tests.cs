using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using SQLCloud;
using Xunit;

public class Part007Tests
{
    /// <summary>
    /// Under Mono the first use of System.Web (SOAP clients) in the runner's AppDomain swaps the settings
    /// that ConfigurationManager reads (TestsCs.dll.config: AzureStorage) for an empty web application's:
    /// let that happen now, once, and put the file's settings back.
    /// </summary>
    static Part007Tests()
    {
        RuntimeHelpers.RunClassConstructor(typeof(System.Web.HttpRuntime).TypeHandle);
        var cliente = typeof(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem");
        typeof(ConfigurationManager).GetMethod("ChangeConfigurationSystem", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new[] { Activator.CreateInstance(cliente, true) });
    }

    static object Control(object forma, string nombre) =>
        forma.GetType().GetProperty(nombre, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(forma);

    /// <summary>
    /// Presses Aceptar and runs the form's messages until the import thread it starts ends; the thread
    /// must touch the form on the form's thread (here checked, as a debugger would). Answers the message box.
    /// </summary>
    static string Importa(object forma)
    {
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = true;
        try
        {
            forma.GetType().GetMethod("btnAceptar_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(forma, new object[] { null, EventArgs.Empty });
            var tr = (Thread)forma.GetType().GetField("tr").GetValue(forma);
            for (var hasta = DateTime.Now.AddSeconds(60); tr.IsAlive && DateTime.Now < hasta; Thread.Sleep(50))
                Application.DoEvents();
            Assert.False(tr.IsAlive);
        }
        finally
        {
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = false;
        }
        Assert.True(((Button)Control(forma, "btnAceptar")).Enabled);
        return ((TextBox)Control(forma, "txtMensajes")).Text;
    }

    static object Forma(string cs, DateTime desde, DateTime hasta)
    {
        var tipo = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "007_My.dll")).GetTypes().First(t => t.Name == "MainClass");
        var forma = Activator.CreateInstance(tipo);
        tipo.GetField("powerBiConnectionString").SetValue(forma, cs);
        tipo.GetMethod("Main").Invoke(forma, null);
        ((DateTimePicker)Control(forma, "DateTimePicker1")).Value = desde;
        ((DateTimePicker)Control(forma, "DateTimePicker2")).Value = hasta;
        return forma;
    }

    /// <summary>One movsinvGlobo row as 014 uploads it; consec is the device's movsinv key.</summary>
    static void Sube(string dia, string guid, int consec, string prcantidad) =>
        new movsinvGlobo(dia, guid) { consec = consec.ToString(), articulo = "P1", cantidad = "1.00", f_movim = dia, usufecha = dia, claveadd = "CL-" + guid, prcantidad = prcantidad }.insertOrUpdate();

    [Fact]
    public void DayRangeOfMovsinvGloboGoesToTheReportingDatabaseResumingAfterTheLastRowKey()
    {
        var dia = new DateTime(2030, 1, 1).AddDays(new Random().Next(20000));
        var pk = dia.ToString("yyyy-MM-dd");
        Sube(pk, "m1", 1, "1.00");
        Sube(pk, "m2", 1, "2.50");   // another device's move with the same consec
        var cs = Datos.NuevaBase().Replace("prueba_", "powerbi_");
        // The range ends on the rows' day at an hour earlier than the start's.
        var forma = Forma(cs, dia.AddDays(-1).AddHours(10), dia.AddHours(9));
        Assert.Equal("Proceso terminado...", Importa(forma));
        var filas = new SQLServerTools().SQLTable("SELECT * FROM movsinv ORDER BY RowKey", cs).Rows;
        Assert.Equal(new[] { pk + "*m1", pk + "*m2" }, filas.Cast<System.Data.DataRow>().Select(r => r["RowKey"]));
        Assert.Equal("CL-m2", filas[1]["claveadd"]);
        Assert.Equal(2.5m, Convert.ToDecimal(filas[1]["prcantidad"]));

        Sube(pk, "m3", 3, "3.00");
        Assert.Equal("Proceso terminado...", Importa(forma));
        filas = new SQLServerTools().SQLTable("SELECT RowKey FROM movsinv ORDER BY RowKey", cs).Rows;
        Assert.Equal(new[] { pk + "*m1", pk + "*m2", pk + "*m3" }, filas.Cast<System.Data.DataRow>().Select(r => r["RowKey"]));
        ((Form)forma).Close();
    }

    [Fact]
    public void AnImportThatFailsStopsShowingItsErrorAndCanBeStartedAgain()
    {
        // No reporting database answers on this port.
        var forma = Forma("Data Source=127.0.0.1,1;Initial Catalog=powerbi_x;User ID=sa;Password=pos;Connection Timeout=2", DateTime.Today, DateTime.Today);
        Assert.StartsWith("Error en iniciaImportacion: ", Importa(forma));
        ((Form)forma).Close();
    }
}
