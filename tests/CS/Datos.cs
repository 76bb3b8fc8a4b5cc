using System;
using System.IO;
using Mono.Data.Sqlite;
using SQLCloud;
using Xunit;

// The tests share the stand-ins and the console, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>Test data: a new POS database on the SQL Server stand-in, a new account on the cloud stand-in.</summary>
static class Datos
{
    public static string NuevaBase()
    {
        return "Data Source=127.0.0.1,1433;Initial Catalog=prueba_" + Guid.NewGuid().ToString("N") + ";User ID=sa;Password=pos";
    }

    public static SQLServerTools Conexion(string cs)
    {
        var sql = new SQLServerTools();
        sql.SetConnection(cs);
        return sql;
    }

    /// <summary>A new account (its RFC) with this user, written into the stand-in's database; a user of that name moves to it.</summary>
    public static string NuevaCuenta(string usuario, string password)
    {
        var rfc = "PRU" + Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper();
        var datos = Environment.GetEnvironmentVariable("STUBS_DATA") ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", ".data");
        using (var cn = new SqliteConnection("Data Source=" + Path.Combine(datos, "cloud", "cloud.db") + ";Version=3;"))
        using (var cmd = new SqliteCommand("DELETE FROM usuarios WHERE usuario = @u; INSERT INTO usuarios (rfc, usuario, password) VALUES (@r, @u, @p)", cn))
        {
            cmd.Parameters.AddWithValue("@r", rfc);
            cmd.Parameters.AddWithValue("@u", usuario);
            cmd.Parameters.AddWithValue("@p", password);
            cn.Open();
            cmd.ExecuteNonQuery();
        }
        return rfc;
    }
}
