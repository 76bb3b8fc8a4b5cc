// Stand-in for the file, catalog and sale service fileOnTheWeb and the online registration service
// Registros2012 (namespace http://pos-services.example/, clients in 033_filesOnTheWeb).
// Files: the folder $STUBS_DATA/cloud/fileOnTheWeb, open to the users of cloud.db (usuario,
// password); a copy or move with no destination goes to its subfolder filesWebService, which is
// served for download at /filesWebService/<name>. The product-code and taxpayer catalogs, the card
// sales and the registrations are tables of cloud.db; the business lines (giros) are those of the
// saved codes. The service key the client sends (mybusinessver) is not checked. Advertising is not
// rebuilt: there is never an advertisement to show. Registrations hand out no key.
using System;
using System.Data;
using System.IO;
using System.Web.Services;

namespace CloudStandIn
{
    [WebService(Namespace = "http://pos-services.example/")]
    public class FileOnTheWeb
    {
        const string Publicos = "filesWebService";

        static string Carpeta => Path.GetFullPath(Path.Combine(Datos.Carpeta, "fileOnTheWeb"));

        /// <summary>The file behind a download address /filesWebService/name, or null.</summary>
        public static string Publicado(string direccion)
        {
            if (!direccion.StartsWith("/" + Publicos + "/", StringComparison.OrdinalIgnoreCase)) return null;
            var ruta = Path.Combine(Carpeta, Publicos, Path.GetFileName(Uri.UnescapeDataString(direccion)));
            return File.Exists(ruta) ? ruta : null;
        }

        /// <summary>The full path of a file of the folder, for a user of the cloud.</summary>
        static string Ruta(string usuario, string password, string archivo)
        {
            if (Datos.Cuenta("", usuario, password) == null) throw new InvalidOperationException("Error: usuario o contraseña incorrectos");
            var ruta = Path.GetFullPath(Path.Combine(Carpeta, (archivo ?? "").Replace('\\', '/').TrimStart('/')));
            if (!ruta.StartsWith(Carpeta + Path.DirectorySeparatorChar)) throw new InvalidOperationException("Error: ruta no válida " + archivo);
            return ruta;
        }

        /// <summary>Where a file goes (with no destination: the download folder), its folder made.</summary>
        static string Destino(string usuario, string password, string origen, string destino)
        {
            var ruta = Ruta(usuario, password, string.IsNullOrEmpty(destino) ? Publicos + "/" + Path.GetFileName(origen.Replace('\\', '/')) : destino);
            Directory.CreateDirectory(Path.GetDirectoryName(ruta));
            return ruta;
        }

        public string copyFile(string usuario, string password, string fileSource, string fileDestiny)
        {
            return Pos.Intenta(() =>
            {
                File.Copy(Ruta(usuario, password, fileSource), Destino(usuario, password, fileSource, fileDestiny), true);
                return "Ok.";
            });
        }

        public string moveFile(string usuario, string password, string fileSource, string fileDestiny)
        {
            return Pos.Intenta(() =>
            {
                var origen = Ruta(usuario, password, fileSource);
                var destino = Destino(usuario, password, fileSource, fileDestiny);
                if (!File.Exists(origen)) throw new FileNotFoundException("Error: no existe el archivo " + fileSource);
                File.Delete(destino);
                File.Move(origen, destino);
                return "Ok.";
            });
        }

        public string deleteFile(string usuario, string password, string fileSource)
        {
            return Pos.Intenta(() =>
            {
                var ruta = Ruta(usuario, password, fileSource);
                if (!File.Exists(ruta)) return "Error: no existe el archivo " + fileSource;
                File.Delete(ruta);
                return "Ok.";
            });
        }

        public string updloadFile(string usuario, string password, byte[] contents, string fileDestiny)
        {
            return Pos.Intenta(() =>
            {
                File.WriteAllBytes(Destino(usuario, password, "", fileDestiny), contents ?? new byte[0]);
                return "Ok.";
            });
        }

        /// <summary>The size in bytes; a missing file or a refused user is a fault.</summary>
        public long fileLength(string usuario, string password, string fileSource)
        {
            return new FileInfo(Ruta(usuario, password, fileSource)).Length;
        }

        public string publicidad(string mensaje, string uid, string estacion)
        {
            return "";
        }

        /// <summary>The product code as &lt;codigo codigo descripcion impuesto .../&gt;, or "" when it is not in the catalog.</summary>
        public string solicitaCodigo(string codigo, string mybusinessver)
        {
            return Registro("codigos", "codigo", codigo);
        }

        public string salvaCodigo(string codigo, string descripcion, string impuesto, string mybusinessver)
        {
            return Salva("codigos", "codigo", codigo, "descripcion = @p1, impuesto = @p2", descripcion, impuesto);
        }

        public string salvaCodigoAdmon(string codigo, string descripcion, string precio, string imagen, string info, string impuesto, string validado, string giro, string mybusinessver)
        {
            return Salva("codigos", "codigo", codigo, "descripcion = @p1, precio = @p2, imagen = @p3, info = @p4, impuesto = @p5, validado = @p6, giro = @p7",
                descripcion, precio, imagen, info, impuesto, validado, giro);
        }

        /// <summary>The business lines of the catalog's codes, one row each.</summary>
        public DataSet llamaGiros(string mybusinessver)
        {
            var giros = new DataSet();
            using (var cn = Datos.Servidor())
                giros.Tables.Add(Datos.Tabla(cn, "SELECT DISTINCT giro FROM codigos WHERE giro <> '' ORDER BY giro"));
            return giros;
        }

        /// <summary>The taxpayer as &lt;rfc rfc nombre calle .../&gt;, or "" when it is not in the catalog.</summary>
        public string solicitaRFC(string rfc, string mybusinessver)
        {
            return Registro("contribuyentes", "rfc", rfc);
        }

        public string salvaRFC(string rfc, string nombre, string calle, string colonia, string poblacion, string estado, string cp, string mybusinessver)
        {
            return Salva("contribuyentes", "rfc", rfc, "nombre = @p1, calle = @p2, colonia = @p3, poblacion = @p4, estado = @p5, cp = @p6", nombre, calle, colonia, poblacion, estado, cp);
        }

        public string salvaRFCAdmon(string rfc, string nombre, string calle, string colonia, string poblacion, string estado, string cp, string validado, string mybusinessver)
        {
            return Salva("contribuyentes", "rfc", rfc, "nombre = @p1, calle = @p2, colonia = @p3, poblacion = @p4, estado = @p5, cp = @p6, validado = @p7",
                nombre, calle, colonia, poblacion, estado, cp, validado);
        }

        /// <summary>Records a card sale; "Ok." and its number.</summary>
        public string enviaVentaAlServidor(int idCliente, int Cuenta, double Total, int idTransaccion, int idTransaccionPuntoClave, int tipoOperacion, int numeroDeAutorizacion,
            string mensaje, int afiliacion, string debitoCredito, string marcaTarjeta, string emisoraDeTarjeta, int idTerminal, string empresa, string tipoDocumento,
            int numeroDocumento, string usuario, string mybusinessver)
        {
            return Pos.Intenta(() =>
            {
                using (var cn = Datos.Servidor())
                {
                    Datos.Ejecutar(cn, "INSERT INTO ventastarjeta (idCliente, cuenta, total, idTransaccion, idTransaccionPuntoClave, tipoOperacion, numeroDeAutorizacion, mensaje, " +
                        "afiliacion, debitoCredito, marcaTarjeta, emisoraDeTarjeta, idTerminal, empresa, tipoDocumento, numeroDocumento, usuario, fecha) VALUES (@p0, @p1, @p2, @p3, @p4, " +
                        "@p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, " + Pos.Ahora + ")", idCliente, Cuenta, Total, idTransaccion, idTransaccionPuntoClave,
                        tipoOperacion, numeroDeAutorizacion, mensaje, afiliacion, debitoCredito, marcaTarjeta, emisoraDeTarjeta, idTerminal, empresa, tipoDocumento, numeroDocumento, usuario);
                    return "Ok." + Datos.Escalar(cn, "SELECT last_insert_rowid()");
                }
            });
        }

        static string Registro(string tabla, string clave, string valor)
        {
            return Pos.Intenta(() =>
            {
                using (var cn = Datos.Servidor())
                {
                    var t = Datos.Tabla(cn, "SELECT * FROM " + tabla + " WHERE " + clave + " = @p0", valor);
                    return t.Rows.Count == 0 ? "" : Datos.Elemento(clave, t.Rows[0]).ToString();
                }
            });
        }

        /// <summary>Adds the entry when it is new and sets the given fields (@p1...); answers the entry as saved.</summary>
        static string Salva(string tabla, string clave, string valor, string campos, params object[] valores)
        {
            var parametros = new object[valores.Length + 1];
            parametros[0] = valor;
            valores.CopyTo(parametros, 1);
            return Pos.Intenta(() =>
            {
                if (string.IsNullOrWhiteSpace(valor)) return "Error: falta " + clave;
                using (var cn = Datos.Servidor())
                    Datos.Ejecutar(cn, "INSERT OR IGNORE INTO " + tabla + " (" + clave + ") VALUES (@p0); UPDATE " + tabla + " SET " + campos + " WHERE " + clave + " = @p0", parametros);
                return Registro(tabla, clave, valor);
            });
        }
    }

    [WebService(Namespace = "http://pos-services.example/")]
    public class Registros2012
    {
        /// <summary>Records the registration of a serial number with its code and e-mail (the last ones given);
        /// answers "Ok." and the registration's number, the same each time that serial registers again.</summary>
        public string Registro2012(string Trick, string sSerie, string codigo, string email)
        {
            return Pos.Intenta(() =>
            {
                using (var cn = Datos.Servidor())
                {
                    Datos.Ejecutar(cn, "INSERT OR IGNORE INTO registros (serie, fecha) VALUES (@p0, " + Pos.Ahora + "); UPDATE registros SET codigo = @p1, email = @p2 WHERE serie = @p0", sSerie, codigo, email);
                    return "Ok." + Datos.Escalar(cn, "SELECT id FROM registros WHERE serie = @p0", sSerie);
                }
            });
        }
    }
}
