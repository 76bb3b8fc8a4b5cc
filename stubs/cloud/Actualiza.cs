// Stand-in for the update service (namespace http://actualiza.example/, client Actualiza.wsActualizar
// in 027_TiempoAire): the newest published version of the recharge library, its changes and its
// download link, from actualiza.db (see actualiza.sql); "" while none is published.
using System.Web.Services;

namespace CloudStandIn
{
    [WebService(Namespace = "http://actualiza.example/")]
    public class WsActualizar
    {
        static string Ultima(string columna)
        {
            using (var cn = Datos.Servicio("actualiza"))
                return Datos.Escalar(cn, "SELECT " + columna + " FROM versiones ORDER BY id DESC LIMIT 1") as string ?? "";
        }

        public string NuevaVersionTAE() { return Ultima("version"); }

        public string InfoCambiosTAE() { return Ultima("cambios"); }

        public string LigadeDescargaTAE() { return Ultima("liga"); }
    }
}
