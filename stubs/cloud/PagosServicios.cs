// Stand-in for the bill-payment service (namespace http://servicios.example/, client
// PagoServicios.PagosServicios in 027_TiempoAire): the services it collects for and their SKUs,
// bank accounts, deposit reports, balance, payments and their listings, on pagosservicios.db (see
// pagosservicios.sql and Prepago.cs). Only the operations the client's callers use.
using System;
using System.Data;
using System.Web.Services;

namespace CloudStandIn
{
    [WebService(Namespace = "http://servicios.example/")]
    public class PagosServicios : Prepago
    {
        public PagosServicios() : base("pagosservicios") { }

        public DataSet Servicios()
        {
            return Lista("Servicios", "SELECT producto AS servicio FROM productos ORDER BY producto");
        }

        public string SKUServicios(string servicio)
        {
            using (var cn = Abrir()) return Datos.Escalar(cn, "SELECT sku FROM productos WHERE producto = @p0", servicio) as string ?? "";
        }

        public string SaldosServicios(string idpos, string pin)
        {
            return SaldoDe(idpos, pin);
        }

        public string DepositosServicios(string idpos, string pin, double monto, string banco, string referencia, string mensaje, DateTime f_operacion)
        {
            return Deposito(idpos, pin, monto, banco, null, referencia, mensaje, f_operacion);
        }

        /// <summary>A payment of any amount to the service of that SKU under the bill's reference.</summary>
        public string PagoServicios(string idpos, string pin, string sku, string proveedor, double Monto, string referencia, string usuario, DateTime usufecha, string usuhora, int venta, string xmldepeticion)
        {
            long existe;
            using (var cn = Abrir()) existe = (long)Datos.Escalar(cn, "SELECT count(*) FROM productos WHERE producto = @p0 AND sku = @p1", proveedor, sku);
            return Vende(idpos, pin, proveedor, sku, Monto, referencia, usuario, usufecha, usuhora, venta,
                existe == 0 ? "El servicio " + proveedor + " no tiene el SKU " + sku : Monto <= 0 ? "El monto debe ser mayor a 0" : string.IsNullOrWhiteSpace(referencia) ? "Falta la referencia" : null);
        }

        public DataSet ConsultaOperaciones(string IdPOS, DateTime fInicial, DateTime FFinal)
        {
            return Operaciones(IdPOS, fInicial, FFinal);
        }

        public DataSet ConsultaDespositos(string IdPOS, DateTime fInicial, DateTime fFinal)
        {
            return Depositos(IdPOS, fInicial, fFinal);
        }
    }
}
