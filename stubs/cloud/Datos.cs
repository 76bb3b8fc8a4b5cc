// Data of the cloud stand-in. Its own database cloud.db holds the users of every account (rfc,
// usuario, password, nombre, grupos: they log in to SQLiteWeb and are the POS users of the pos
// service), the container/file strings and the tables of fileOnTheWeb and Registros2012. Each
// account (RFC) has its own SQLite file <RFC>.db, made from schema.sql on first use; an account
// exists once it has a user. The recharge, bill-payment and update services of 027 keep their data
// in tiempoaire.db, pagosservicios.db and actualiza.db.
using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Mono.Data.Sqlite;

namespace CloudStandIn
{
    static class Datos
    {
        static string carpeta;
        static string esquema;

        public static string Carpeta => carpeta;

        public static void Iniciar(string folder)
        {
            carpeta = folder;
            Directory.CreateDirectory(carpeta);
            using (var r = new StreamReader(typeof(Datos).Assembly.GetManifestResourceStream("schema.sql")))
                esquema = r.ReadToEnd();
            using (var cn = Abrir("cloud"))
                Ejecutar(cn, "CREATE TABLE IF NOT EXISTS usuarios (rfc TEXT, usuario TEXT, password TEXT, nombre TEXT, grupos TEXT);" +
                    "CREATE TABLE IF NOT EXISTS posstrings (contenedor TEXT, archivo TEXT, datos TEXT, PRIMARY KEY (contenedor, archivo));" +
                    "CREATE TABLE IF NOT EXISTS codigos (codigo TEXT PRIMARY KEY, descripcion TEXT, impuesto TEXT, precio TEXT, imagen TEXT, info TEXT, validado TEXT, giro TEXT);" +
                    "CREATE TABLE IF NOT EXISTS contribuyentes (rfc TEXT PRIMARY KEY, nombre TEXT, calle TEXT, colonia TEXT, poblacion TEXT, estado TEXT, cp TEXT, validado TEXT);" +
                    "CREATE TABLE IF NOT EXISTS ventastarjeta (id INTEGER PRIMARY KEY, idCliente INTEGER, cuenta INTEGER, total NUMERIC, idTransaccion INTEGER, " +
                    "idTransaccionPuntoClave INTEGER, tipoOperacion INTEGER, numeroDeAutorizacion INTEGER, mensaje TEXT, afiliacion INTEGER, debitoCredito TEXT, marcaTarjeta TEXT, " +
                    "emisoraDeTarjeta TEXT, idTerminal INTEGER, empresa TEXT, tipoDocumento TEXT, numeroDocumento INTEGER, usuario TEXT, fecha TEXT);" +
                    "CREATE TABLE IF NOT EXISTS registros (id INTEGER PRIMARY KEY, serie TEXT UNIQUE, codigo TEXT, email TEXT, fecha TEXT)");
            foreach (var servicio in new[] { "tiempoaire", "pagosservicios", "actualiza" })
                Servicio(servicio).Dispose();
        }

        /// <summary>The database of a third-party service (tiempoaire, pagosservicios, actualiza): its own
        /// file, made from the embedded SQL file of that name when it is new.</summary>
        public static SqliteConnection Servicio(string nombre)
        {
            var nueva = !File.Exists(Path.Combine(carpeta, nombre + ".db"));
            var cn = Abrir(nombre);
            if (nueva)
                using (var r = new StreamReader(typeof(Datos).Assembly.GetManifestResourceStream(nombre + ".sql")))
                    Ejecutar(cn, r.ReadToEnd());
            return cn;
        }

        static SqliteConnection Abrir(string nombre)
        {
            var cn = new SqliteConnection("Data Source=" + Path.Combine(carpeta, nombre + ".db") + ";Version=3;");
            cn.Open();
            return cn;
        }

        public static SqliteConnection Servidor()
        {
            return Abrir("cloud");
        }

        /// <summary>The RFC of the account the user logs in to (an empty rfc: the user's own account), or null.</summary>
        public static string Cuenta(string rfc, string usuario, string password)
        {
            using (var cn = Servidor())
                return Escalar(cn, "SELECT rfc FROM usuarios WHERE usuario = @p0 AND password = @p1 AND (@p2 = '' OR upper(rfc) = upper(@p2))", usuario, password, rfc ?? "") as string;
        }

        /// <summary>Opens the database of an existing account, made from schema.sql when it is new.</summary>
        public static SqliteConnection AbrirCuenta(string rfc)
        {
            rfc = (rfc ?? "").Trim().ToUpperInvariant();
            using (var cn = Servidor())
                if (rfc == "" || rfc != Path.GetFileName(rfc) || Escalar(cn, "SELECT rfc FROM usuarios WHERE upper(rfc) = @p0", rfc) == null)
                    throw new InvalidOperationException("Error: no existe la cuenta " + rfc);
            var nueva = !File.Exists(Path.Combine(carpeta, rfc + ".db"));
            var cuenta = Abrir(rfc);
            if (nueva)
            {
                Ejecutar(cuenta, esquema);
                Ejecutar(cuenta, "INSERT INTO cuenta (rfc) VALUES (@p0)", rfc);
            }
            return cuenta;
        }

        static SqliteCommand Comando(SqliteConnection cn, string sql, object[] valores)
        {
            var cmd = new SqliteCommand(sql, cn);
            for (int i = 0; i < valores.Length; i++) cmd.Parameters.AddWithValue("@p" + i, valores[i] ?? DBNull.Value);
            return cmd;
        }

        public static int Ejecutar(SqliteConnection cn, string sql, params object[] valores)
        {
            using (var cmd = Comando(cn, sql, valores)) return cmd.ExecuteNonQuery();
        }

        public static object Escalar(SqliteConnection cn, string sql, params object[] valores)
        {
            using (var cmd = Comando(cn, sql, valores)) return cmd.ExecuteScalar();
        }

        /// <summary>A row as an element with one attribute per column that has a value.</summary>
        public static XElement Elemento(string nombre, DataRow r)
        {
            return new XElement(nombre, r.Table.Columns.Cast<DataColumn>().Where(c => !r.IsNull(c))
                .Select(c => new XAttribute(c.ColumnName, Convert.ToString(r[c], CultureInfo.InvariantCulture))));
        }

        /// <summary>The rows of a query; repeated column names (joins) get a number appended.</summary>
        public static DataTable Tabla(SqliteConnection cn, string sql, params object[] valores)
        {
            var t = new DataTable("Table");
            using (var cmd = Comando(cn, sql, valores))
            using (var r = cmd.ExecuteReader())
                t.Load(r);
            return t;
        }
    }
}
