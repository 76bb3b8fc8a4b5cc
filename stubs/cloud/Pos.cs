// Stand-in for the poscloud services (namespace http://solberix.com/): serverService (client in
// 001_MyCFD) and pos (client in 033_filesOnTheWeb). Devices, messages, sales and the mail outbox live
// in the account's database (tables dispositivos, mensajes, ventasacumuladas, correos), users and
// container/file strings in cloud.db.
// Answers follow the parts' convention: "Ok." (& a value), or a text that starts with "Error".
using System;
using System.Linq;
using System.Web.Services;
using System.Xml.Linq;
using Mono.Data.Sqlite;

namespace CloudStandIn
{
    [WebService(Namespace = "http://solberix.com/")]
    public class ServerService
    {
        /// <summary>The address of the server that holds the account.</summary>
        public string servidor(string rfc)
        {
            return Pos.EnCuenta(rfc, cn => Program.Direccion);
        }
    }

    [WebService(Namespace = "http://solberix.com/")]
    public class Pos
    {
        public const string Ahora = "strftime('%Y-%m-%d %H:%M:%S', 'now', 'localtime')";

        /// <summary>The answer of the action, or the reason it failed as a text that starts with "Error".</summary>
        public static string Intenta(Func<string> accion)
        {
            try
            {
                return accion();
            }
            catch (Exception ex)
            {
                return ex.Message.StartsWith("Error") ? ex.Message : "Error: " + ex.Message;
            }
        }

        public static string EnCuenta(string rfc, Func<SqliteConnection, string> accion)
        {
            return Intenta(() =>
            {
                using (var cn = Datos.AbrirCuenta(rfc)) return accion(cn);
            });
        }

        public string insertaDispositivos(string rfc, string concentrador, string nombre, string tipo, string almacen)
        {
            var guid = Guid.NewGuid().ToString();
            return EnCuenta(rfc, cn =>
            {
                Datos.Ejecutar(cn, "INSERT INTO dispositivos (dispositivo, concentrador, nombre, tipo, almacen) VALUES (@p0, @p1, @p2, @p3, @p4)", guid, concentrador, nombre, tipo, almacen);
                return "Ok." + guid;
            });
        }

        /// <summary>
        /// The device as "rfc:dispositivo:nombre:concentrador:tipo:almacen:ventas:facturas:pedidos:productos:masterproductos"
        /// (module flags 1/0 at 6 to 10). The device asking for itself is its connection: ultimaconexion is set.
        /// </summary>
        public string obtenerDispositivo(string rfc, string guidDispositivo)
        {
            return EnCuenta(rfc, cn =>
            {
                var t = Datos.Tabla(cn, "SELECT nombre, concentrador, tipo, almacen, ventas, facturas, pedidos, productos, masterproductos FROM dispositivos WHERE dispositivo = @p0", guidDispositivo);
                if (t.Rows.Count == 0) return "Error: no existe el dispositivo " + guidDispositivo;
                Datos.Ejecutar(cn, "UPDATE dispositivos SET ultimaconexion = " + Ahora + " WHERE dispositivo = @p0", guidDispositivo);
                return rfc + ":" + guidDispositivo + ":" + string.Join(":", t.Rows[0].ItemArray.Select(v => Convert.ToString(v)));
            });
        }

        /// <summary>"Ok." and the user's permission string (0/1 characters), "No se encontro usuario", or the reason.</summary>
        public string consultaUsuario(string rfc, string usuario, string password)
        {
            using (var cn = Datos.Servidor())
            {
                var t = Datos.Tabla(cn, "SELECT password, grupos FROM usuarios WHERE upper(rfc) = upper(@p0) AND usuario = @p1", rfc, usuario);
                if (t.Rows.Count == 0) return "No se encontro usuario";
                return Convert.ToString(t.Rows[0]["password"]) == password ? "Ok." + t.Rows[0]["grupos"] : "Contraseña incorrecta";
            }
        }

        public string insertaMensajes(string rfc, string emisor, string receptor, string xmlMensaje)
        {
            var guid = Guid.NewGuid().ToString();
            return EnCuenta(rfc, cn =>
            {
                Datos.Ejecutar(cn, "INSERT INTO mensajes (guid, emisor, receptor, mensaje, fecha) VALUES (@p0, @p1, @p2, @p3, " + Ahora + ")", guid, emisor, receptor, xmlMensaje);
                return "Ok." + guid;
            });
        }

        /// <summary>The receiver's messages not yet understood, as &lt;mensajes&gt;&lt;mensaje guid emisor fecha/&gt;...</summary>
        public string obtieneMensajes(string rfc, string receptor)
        {
            return EnCuenta(rfc, cn => new XElement("mensajes",
                Datos.Tabla(cn, "SELECT guid, emisor, fecha FROM mensajes WHERE receptor = @p0 AND entendido = 0 ORDER BY fecha", receptor).Rows.Cast<System.Data.DataRow>()
                    .Select(r => new XElement("mensaje", new XAttribute("guid", r["guid"]), new XAttribute("emisor", r["emisor"]), new XAttribute("fecha", r["fecha"])))).ToString());
        }

        public string obtieneMensaje(string rfc, string guidMensaje)
        {
            return EnCuenta(rfc, cn => Datos.Escalar(cn, "SELECT mensaje FROM mensajes WHERE guid = @p0", guidMensaje) as string ?? "Error: no existe el mensaje " + guidMensaje);
        }

        public string entendidoMensaje(string rfc, string guidMensaje)
        {
            return EnCuenta(rfc, cn => Datos.Ejecutar(cn, "UPDATE mensajes SET entendido = 1 WHERE guid = @p0", guidMensaje) > 0 ? "Ok." : "Error: no existe el mensaje " + guidMensaje);
        }

        /// <summary>A mail from the account: kept in its outbox (table correos), not sent on; "Ok." and its number.</summary>
        public string mensajeCorreo(string rfc, string nombreEmisor, string correo, string receptorNombre, string asunto, string s)
        {
            return EnCuenta(rfc, cn =>
            {
                Datos.Ejecutar(cn, "INSERT INTO correos (emisor, correo, receptor, asunto, cuerpo, fecha) VALUES (@p0, @p1, @p2, @p3, @p4, " + Ahora + ")", nombreEmisor, correo, receptorNombre, asunto, s);
                return "Ok." + Datos.Escalar(cn, "SELECT last_insert_rowid()");
            });
        }

        /// <summary>
        /// The account's sales (ventasacumuladas) that meet filtro, a condition on its columns ("" for all), newest
        /// first, at most limit, as &lt;ventas&gt;&lt;venta column="value" .../&gt;...
        /// </summary>
        public string obtieneVentas(string rfc, string filtro, int limit)
        {
            return EnCuenta(rfc, cn => new XElement("ventas",
                Datos.Tabla(cn, "SELECT * FROM ventasacumuladas" + (string.IsNullOrWhiteSpace(filtro) ? "" : " WHERE " + filtro) +
                    " ORDER BY fechaEmision DESC, horaEmision DESC LIMIT @p0", limit).Rows.Cast<System.Data.DataRow>().Select(r => Datos.Elemento("venta", r))).ToString());
        }

        public string insertarPOSString(string container, string file, string data)
        {
            using (var cn = Datos.Servidor())
                Datos.Ejecutar(cn, "INSERT OR REPLACE INTO posstrings (contenedor, archivo, datos) VALUES (@p0, @p1, @p2)", container, file, data);
            return "Ok.";
        }

        public string obtienePOSString(string container, string file)
        {
            using (var cn = Datos.Servidor())
                return Datos.Escalar(cn, "SELECT datos FROM posstrings WHERE contenedor = @p0 AND archivo = @p1", container, file) as string ?? "Error: no existe " + container + "/" + file;
        }
    }
}
