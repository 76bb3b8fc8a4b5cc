using System;
using SQLCloud;
using Xunit;

public class Part008Tests
{
    [Fact]
    public void QueuedQueryOfThisDeviceIsAnsweredWithItsResult()
    {
        // 008 logs in with the user its code names.
        Datos.NuevaCuenta("YOUR_SQLCLOUD_USER", "YOUR_SQLCLOUD_KEY");
        var cs = Datos.NuevaBase();
        var sql = Datos.Conexion(cs);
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
