/*
 * Tests that the ENVIAQUERYS process answers cloud sqlresult rows queued for this database's
 * device. Responde builds a fresh POS database whose device is DISP-8, queues the given rows in
 * the cloud table, and runs the process once through RunFromDatabase. It then hands back the cloud
 * connection so each test can read what was written. The tests cover four cases: rows for another
 * receptor, rows already marked contestado, and a failing query, each left untouched, while
 * pending rows get their result as element text.
 */
using System;
using SQLCloud;
using Xunit;

public class Part008Tests
{
    /// <summary>A POS database of device DISP-8 (branch CENTRO), these rows queued in the cloud, then one ENVIAQUERYS run.</summary>
    static SQLCloud.SQLCloud Responde(string filas, out string cs)
    {
        // 008 logs in with the user its code names.
        Datos.NuevaCuenta("YOUR_SQLCLOUD_USER", "YOUR_SQLCLOUD_KEY");
        // The connection string goes out to the caller so a test can read the local database
        // afterwards.
        cs = Datos.NuevaBase();
        var sql = Datos.Conexion(cs);
        // The process compares this cfd_datos device id with receptor, and the queued SELECTs read
        // back this econfig sucursal.
        Assert.Equal("Ok.", sql.SQLExec("INSERT INTO cfd_datos (iddispositivo) VALUES ('DISP-8'); INSERT INTO econfig (sucursal) VALUES ('CENTRO')"));
        var nube = new SQLCloud.SQLCloud();
        nube.StartSQLCloud("YOUR_SQLCLOUD_USER", "YOUR_SQLCLOUD_KEY");
        // filas is pasted in as a raw VALUES list, so callers write quoted tuples in the order
        // receptor, sqlquery, sqlresult, contestado.
        Assert.Equal("Ok.", nube.SQLExec("INSERT INTO sqlresult (receptor, sqlquery, sqlresult, contestado) VALUES " + filas));

        // An empty string from RunFromDatabase is what the test accepts as a clean run.
        Assert.Equal("", new SQLCloudTools().RunFromDatabase("ENVIAQUERYS", cs, "", "SUP", "ESTACION01", ""));
        return nube;
    }

    [Fact]
    public void QueuedQueryOfThisDeviceIsAnsweredWithItsResult()
    {
        var nube = Responde("('DISP-8', 'SELECT sucursal FROM econfig', NULL, 0), ('OTRO', 'SELECT 1', NULL, 0)", out _);

        // Ordering by receptor puts DISP-8 before OTRO, so row 0 is this device's row.
        var t = nube.SQLSelectAsDataTable("SELECT receptor, sqlresult, contestado FROM sqlresult ORDER BY receptor");
        Assert.Equal(1L, Convert.ToInt64(t.Rows[0]["contestado"]));
        Assert.Contains("<sucursal>CENTRO</sucursal>", t.Rows[0]["sqlresult"].ToString());
        Assert.Equal(0L, Convert.ToInt64(t.Rows[1]["contestado"]));
        Assert.True(t.Rows[1].IsNull("sqlresult"));
    }

    [Fact]
    public void EachPendingQueryGetsItsOwnResultAndAnsweredOnesAreNotRunAgain()
    {
        // The doubled quotes escape the literal inside SQL, and this UPDATE row already carries
        // contestado 1.
        var nube = Responde("('DISP-8', 'UPDATE econfig SET sucursal = ''NORTE''', 'hecho', 1), " +
            "('DISP-8', 'SELECT sucursal FROM econfig', NULL, 0), ('DISP-8', 'SELECT iddispositivo FROM cfd_datos', NULL, 0)", out var cs);

        var t = nube.SQLSelectAsDataTable("SELECT sqlresult FROM sqlresult ORDER BY id");
        Assert.Equal("hecho", t.Rows[0][0]);
        Assert.Contains("<sucursal>CENTRO</sucursal>", t.Rows[1][0].ToString());
        Assert.Contains("<iddispositivo>DISP-8</iddispositivo>", t.Rows[2][0].ToString());
        // sucursal is still CENTRO locally, which shows the answered UPDATE was not executed.
        Assert.Equal("CENTRO", new SQLServerTools().SQLTable("SELECT sucursal FROM econfig", cs).Rows[0][0]);
    }

    [Fact]
    public void AFailingQueryStaysUnansweredAndTheNextOneIsAnswered()
    {
        var nube = Responde("('DISP-8', 'SELECT * FROM no_existe', NULL, 0), ('DISP-8', 'SELECT sucursal FROM econfig', NULL, 0)", out _);

        var t = nube.SQLSelectAsDataTable("SELECT sqlresult, contestado FROM sqlresult ORDER BY id");
        // The query on a missing table fails, yet its row keeps contestado 0 and the loop still
        // reaches the next row.
        Assert.Equal(0L, Convert.ToInt64(t.Rows[0]["contestado"]));
        Assert.Contains("<sucursal>CENTRO</sucursal>", t.Rows[1]["sqlresult"].ToString());
    }
}
