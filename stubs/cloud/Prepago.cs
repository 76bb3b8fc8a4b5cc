// Work shared by the stand-ins of the prepaid services that 027 (TiempoAire) calls: the recharge
// service (TiempoAire.cs) and the bill-payment service (PagosServicios.cs). Each keeps, in its own
// SQLite file, the products it sells, the bank accounts that take deposits, the deposits the points
// of sale report and the sales they make; the points of sale are those registered with the
// recharge service. A balance is the confirmed deposits less the sales; a sale needs the balance.
using System;
using System.Data;
using System.Globalization;
using System.Xml.Linq;
using Mono.Data.Sqlite;

namespace CloudStandIn
{
    public abstract class Prepago
    {
        readonly string datos;

        protected Prepago(string datos)
        {
            this.datos = datos;
        }

        protected SqliteConnection Abrir()
        {
            return Datos.Servicio(datos);
        }

        /// <summary>The point of sale is registered with the recharge service and the PIN is its own.</summary>
        protected static bool Registrado(string idpos, object pin)
        {
            long n;
            if (!long.TryParse(Convert.ToString(pin, CultureInfo.InvariantCulture), out n)) return false;
            using (var cn = Datos.Servicio("tiempoaire"))
                return (long)Datos.Escalar(cn, "SELECT count(*) FROM pdv WHERE idpos = @p0 AND pin = @p1", idpos, n) > 0;
        }

        static double Saldo(SqliteConnection cn, string idpos)
        {
            return Convert.ToDouble(Datos.Escalar(cn, "SELECT (SELECT ifnull(sum(monto), 0) FROM depositos WHERE idpos = @p0 AND confirmado = 1)" +
                " - (SELECT ifnull(sum(monto), 0) FROM operaciones WHERE idpos = @p0)", idpos));
        }

        /// <summary>The balance as a number, or why it cannot be told.</summary>
        protected string SaldoDe(string idpos, object pin)
        {
            if (!Registrado(idpos, pin)) return "No es posible consultar su saldo en este momento. El punto de venta no está registrado o su PIN no es correcto.";
            using (var cn = Abrir()) return Saldo(cn, idpos).ToString("0.00", CultureInfo.InvariantCulture);
        }

        public DataSet ConsultaBanco()
        {
            return Lista("Bancos", "SELECT DISTINCT banco FROM cuentas ORDER BY banco");
        }

        public DataSet ConsultaCuentas(string banco)
        {
            return Lista("Cuentas", "SELECT cuenta FROM cuentas WHERE banco = @p0 ORDER BY cuenta", banco);
        }

        /// <summary>The page of notices the forms show: the service's own address.</summary>
        public string URLdeServicio()
        {
            return Program.Direccion + GetType().Name + ".asmx";
        }

        protected DataSet Lista(string tabla, string sql, params object[] valores)
        {
            var ds = new DataSet();
            using (var cn = Abrir()) ds.Tables.Add(Datos.Tabla(cn, sql, valores));
            ds.Tables[0].TableName = tabla;
            return ds;
        }

        /// <summary>Records a deposit report (any account of the bank when cuenta is null): "Ok." or the reason.</summary>
        protected string Deposito(string idpos, string pin, double monto, string banco, string cuenta, string referencia, string mensaje, DateTime fecha)
        {
            if (!Registrado(idpos, pin)) return "El punto de venta no está registrado o su PIN no es correcto";
            if (monto <= 0) return "El monto debe ser mayor a 0";
            if (string.IsNullOrWhiteSpace(referencia)) return "Falta la referencia del depósito";
            using (var cn = Abrir())
            {
                if ((long)Datos.Escalar(cn, "SELECT count(*) FROM cuentas WHERE banco = @p0 AND (@p1 IS NULL OR cuenta = @p1)", banco, cuenta) == 0)
                    return "No se reciben depósitos en la cuenta " + banco + " " + cuenta;
                Datos.Ejecutar(cn, "INSERT INTO depositos (idpos, monto, banco, cuenta, referencia, mensaje, fecha, reportado) " +
                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, datetime('now', 'localtime'))", idpos, monto, banco, cuenta, referencia, mensaje, Dia(fecha));
            }
            return "Ok.";
        }

        protected DataSet Depositos(string idpos, DateTime desde, DateTime hasta)
        {
            return Lista("Depositos", "SELECT id, fecha, banco, cuenta, referencia, monto, CASE confirmado WHEN 1 THEN 'Confirmado' ELSE 'Por confirmar' END AS estado " +
                "FROM depositos WHERE idpos = @p0 AND fecha BETWEEN @p1 AND @p2 ORDER BY id", idpos, Dia(desde), Dia(hasta));
        }

        protected DataSet Operaciones(string idpos, DateTime desde, DateTime hasta)
        {
            return Lista("Recargas", "SELECT folio, fecha, hora, producto, sku, numero, monto, usuario, venta FROM operaciones " +
                "WHERE idpos = @p0 AND fecha BETWEEN @p1 AND @p2 ORDER BY folio", idpos, Dia(desde), Dia(hasta));
        }

        /// <summary>
        /// Makes one sale when the point of sale, the product (rechazo null) and the balance allow it.
        /// Answers as the library's respuesta element: errorcode 0 and the folio as authcode, else the reason.
        /// </summary>
        protected string Vende(string idpos, string pin, string producto, string sku, double monto, string numero, string usuario, DateTime fecha, string hora, int venta, string rechazo)
        {
            int codigo = rechazo == null ? 0 : 2;
            long folio = 0;
            using (var cn = Abrir())
                if (!Registrado(idpos, pin))
                {
                    codigo = 1;
                    rechazo = "El punto de venta no está registrado o su PIN no es correcto";
                }
                else if (codigo == 0 && Saldo(cn, idpos) < monto)
                {
                    codigo = 3;
                    rechazo = "Saldo insuficiente";
                }
                else if (codigo == 0)
                {
                    Datos.Ejecutar(cn, "INSERT INTO operaciones (idpos, producto, sku, monto, numero, usuario, fecha, hora, venta) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                        idpos, producto, sku, monto, numero, usuario, Dia(fecha), hora, venta);
                    folio = (long)Datos.Escalar(cn, "SELECT last_insert_rowid()");
                }
            return new XElement("respuesta", new XAttribute("errorcode", codigo), new XAttribute("result", codigo == 0 ? "Ok." : "Error"),
                new XAttribute("authcode", codigo == 0 ? folio.ToString() : ""), new XAttribute("responsemessage", rechazo ?? "Operación exitosa"),
                new XAttribute("carrier", producto ?? ""), new XAttribute("sku", sku ?? ""),
                new XAttribute("monto", monto.ToString(CultureInfo.InvariantCulture)), new XAttribute("numero", numero ?? "")).ToString(SaveOptions.DisableFormatting);
        }

        static string Dia(DateTime fecha)
        {
            return fecha.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
        }
    }
}
