// Stand-in for the airtime recharge service (namespace http://ws.recargas.example/, client
// Tae.TiempoAire in 027_TiempoAire): registration of points of sale, carriers and their amounts,
// bank accounts, deposit reports, balance, top-ups and their listings, on tiempoaire.db (see
// tiempoaire.sql and Prepago.cs). Only the operations the client's callers use.
using System;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web.Services;
using System.Xml;
using System.Xml.Linq;

namespace CloudStandIn
{
    [WebService(Namespace = "http://ws.recargas.example/")]
    public class TiempoAire : Prepago
    {
        public TiempoAire() : base("tiempoaire") { }

        /// <summary>The next number of a counter (IDPOS: the consecutive part of a new point of sale's id).</summary>
        public int TraeSiguiente(string dato)
        {
            using (var cn = Abrir())
            {
                Datos.Ejecutar(cn, "INSERT OR IGNORE INTO consecutivos VALUES (@p0, 0); UPDATE consecutivos SET consec = consec + 1 WHERE dato = @p0", dato);
                return Convert.ToInt32(Datos.Escalar(cn, "SELECT consec FROM consecutivos WHERE dato = @p0", dato));
            }
        }

        /// <summary>How many points of sale hold the id: 0 when it is free.</summary>
        public int VerificaID(string id)
        {
            using (var cn = Abrir()) return Convert.ToInt32(Datos.Escalar(cn, "SELECT count(*) FROM pdv WHERE idpos = @p0", id));
        }

        /// <summary>Registers a point of sale under a free id of the form the service hands out ("MBPS", its 7-digit counter, hex): "Ok." or the reason.</summary>
        public string AltaPDV(string IDPOS, int pin, string nombre, string direccion, string ciudad, string estado, string telefono, string correo, string cadena,
            string giro, string negocio, int enviarPublicidad, string celular, int notificacion, double montonotificacion)
        {
            if (!Regex.IsMatch(IDPOS ?? "", "^MBPS[0-9]{7}[0-9A-F]{1,5}$")) return "El ID POS " + IDPOS + " no es válido";
            if (pin < 1 || pin > 999999) return "El PIN no es válido";
            if (string.IsNullOrWhiteSpace(nombre) || string.IsNullOrWhiteSpace(correo)) return "Faltan el nombre o el correo";
            if (VerificaID(IDPOS) > 0) return "El ID POS " + IDPOS + " ya está registrado";
            using (var cn = Abrir())
                Datos.Ejecutar(cn, "INSERT INTO pdv VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, datetime('now', 'localtime'))",
                    IDPOS, pin, nombre, direccion, ciudad, estado, telefono, correo, cadena, giro, negocio, enviarPublicidad, celular, notificacion, montonotificacion);
            return "Ok.";
        }

        /// <summary>
        /// The first lines of the registration file of another station of the point of sale (id, PIN,
        /// name, e-mail), written as the library writes that file; unknown data are refused.
        /// </summary>
        public string RecuperaDatosDeIDPOS(string IDPOS, int Pin, string Correo)
        {
            using (var cn = Abrir())
            {
                var t = Datos.Tabla(cn, "SELECT idpos, pin, nombre, correo FROM pdv WHERE idpos = @p0 AND pin = @p1 AND lower(correo) = lower(@p2)", IDPOS, Pin, Correo);
                if (t.Rows.Count == 0) throw new InvalidOperationException("Los datos no corresponden a un punto de venta registrado");
                return string.Join("\r\n", t.Rows[0].ItemArray.Select(v => Linea(Convert.ToString(v))));
            }
        }

        /// <summary>A line of the registration file (tmabep.dll): each character moved up by the library's shift for key 777.</summary>
        static string Linea(string texto)
        {
            const int desplazamiento = 12;   // CLng(777 / 256 * 4) in Funciones.Encripta
            return new string(texto.Select(c => (char)(c + desplazamiento)).ToArray());
        }

        public DataSet Operadores()
        {
            return Lista("Operadores", "SELECT DISTINCT producto AS operador FROM productos ORDER BY producto");
        }

        /// <summary>The carrier's amounts as &lt;montorecargas carrier=""&gt;&lt;montos sku="" monto=""/&gt;...</summary>
        public string MontosRecargas(string operador)
        {
            using (var cn = Abrir())
                return new XElement("montorecargas", new XAttribute("carrier", operador ?? ""),
                    Datos.Tabla(cn, "SELECT sku, monto FROM productos WHERE producto = @p0 ORDER BY monto", operador).Rows.Cast<DataRow>()
                        .Select(r => new XElement("montos", new XAttribute("sku", r["sku"]), new XAttribute("monto", XmlConvert.ToString(Convert.ToDecimal(r["monto"])))))).ToString();
        }

        public string ConsultaSaldo(string idpos, int pin)
        {
            return SaldoDe(idpos, pin);
        }

        /// <summary>The accounts that take deposits: "Banco: b|Cuenta: c|Titular: t" each, joined by ";".</summary>
        public string ConsultaCtaBanco()
        {
            using (var cn = Abrir())
                return string.Join(";", Datos.Tabla(cn, "SELECT banco, cuenta, titular FROM cuentas ORDER BY banco, cuenta").Rows.Cast<DataRow>()
                    .Select(r => "Banco: " + r["banco"] + "|Cuenta: " + r["cuenta"] + "|Titular: " + r["titular"]));
        }

        public string RepDeposito(string idpos, string pin, double monto, string banco, string cuenta, string referencia, string mensaje, DateTime f_operacion)
        {
            return Deposito(idpos, pin, monto, banco, cuenta ?? "", referencia, mensaje, f_operacion);
        }

        /// <summary>A top-up of one of the carrier's amounts to a 10-digit number.</summary>
        public string RecargaTiempoAire(string IDPOS, string pin, string operador, double Monto, string Numero, string usuario, DateTime usufecha, string usuhora, int venta, string xmldepeticion)
        {
            string sku;
            using (var cn = Abrir()) sku = Datos.Escalar(cn, "SELECT sku FROM productos WHERE producto = @p0 AND monto = @p1", operador, Monto) as string;
            return Vende(IDPOS, pin, operador, sku, Monto, Numero, usuario, usufecha, usuhora, venta,
                sku == null ? "El operador " + operador + " no tiene recargas de " + Monto : !Regex.IsMatch(Numero ?? "", "^[0-9]{10}$") ? "El número debe ser de 10 dígitos" : null);
        }

        public DataSet ConsultaRecargas(string IdPOS, DateTime fInicial, DateTime FFinal)
        {
            return Operaciones(IdPOS, fInicial, FFinal);
        }

        public DataSet ConsultaDespositos(string IdPOS, DateTime fInicial, DateTime FFinal)
        {
            return Depositos(IdPOS, fInicial, FFinal);
        }
    }
}
