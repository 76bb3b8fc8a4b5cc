using System;
using System.IO;
using Mono.Data.Sqlite;
using SQLCloud;
using Xunit;

// The tests share the stand-ins and the console, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class Part008Tests
{
    /// <summary>The user that 008 logs in with, moved to a new cloud account (written into the stand-in's database).</summary>
    static void CuentaDe008()
    {
        var datos = Environment.GetEnvironmentVariable("STUBS_DATA") ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", ".data");
        using (var cn = new SqliteConnection("Data Source=" + Path.Combine(datos, "cloud", "cloud.db") + ";Version=3;"))
        using (var cmd = new SqliteCommand("DELETE FROM usuarios WHERE usuario = @u; INSERT INTO usuarios (rfc, usuario, password) VALUES (@r, @u, @p)", cn))
        {
            cmd.Parameters.AddWithValue("@r", "PRU" + Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper());
            cmd.Parameters.AddWithValue("@u", "YOUR_SQLCLOUD_USER");
            cmd.Parameters.AddWithValue("@p", "YOUR_SQLCLOUD_KEY");
            cn.Open();
            cmd.ExecuteNonQuery();
        }
    }

    [Fact]
    public void QueuedQueryOfThisDeviceIsAnsweredWithItsResult()
    {
        CuentaDe008();
        var cs = "Data Source=127.0.0.1,1433;Initial Catalog=prueba_" + Guid.NewGuid().ToString("N") + ";User ID=sa;Password=pos";
        var sql = new SQLServerTools();
        sql.SetConnection(cs);
        Assert.Equal("Ok.", sql.SQLExec("INSERT INTO cfd_datos (iddispositivo) VALUES ('DISP-8'); INSERT INTO econfig (sucursal) VALUES ('CENTRO')"));
        var nube = new SQLCloud.SQLCloud();
        nube.StartSQLCloud("YOUR_SQLCLOUD_USER", "YOUR_SQLCLOUD_KEY");
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO sqlresult (receptor, sqlquery) VALUES ('DISP-8', 'SELECT sucursal FROM econfig'), ('OTRO', 'SELECT 1')"));

        Assert.Equal("", new SQLCloudTools().RunFromDatabase("ENVIAQUERYS", cs, "", "SUP", "ESTACION01", ""));

        var t = nube.SQLSelectAsDataTable("SELECT receptor, sqlresult, contestado FROM sqlresult ORDER BY receptor");
        Assert.Equal(1L, Convert.ToInt64(t.Rows[0]["contestado"]));
        Assert.Contains("<sucursal>CENTRO</sucursal>", t.Rows[0]["sqlresult"].ToString());
        Assert.Equal(0L, Convert.ToInt64(t.Rows[1]["contestado"]));
        Assert.True(t.Rows[1].IsNull("sqlresult"));
    }
}
