// Stand-in for the SQLiteWeb service (namespace http://solberix.com/, client in
// 001_MyCFD net.solberix.oficina): SQL of one account on its SQLite file. The RFC, user and
// password must match a user of cloud.db; an empty RFC means the account of that user.
using System;
using System.Data;
using System.Web.Services;
using System.Xml.Serialization;

namespace CloudStandIn
{
    [XmlType(Namespace = "http://solberix.com/")]
    public class SQLiteResult
    {
        public DataTable Table;
        public bool IsOk;
        public string LastError = "";
        public long LastID;
    }

    [WebService(Namespace = "http://solberix.com/")]
    public class SQLiteWeb
    {
        SQLiteResult ultimo = new SQLiteResult { IsOk = true };

        public SQLiteResult SelectSQL(string RFC, string Usuario, string Password, string SQL) { return Ejecutar(RFC, Usuario, Password, SQL, 0); }

        public SQLiteResult ExecSQL(string RFC, string Usuario, string Password, string SQL) { return Ejecutar(RFC, Usuario, Password, SQL, 1); }

        public SQLiteResult ExecSQL_ID(string RFC, string Usuario, string Password, string SQL) { return Ejecutar(RFC, Usuario, Password, SQL, 2); }

        /// <summary>Outcome of the last SQL call.</summary>
        public bool IsOk() { return ultimo.IsOk; }

        public string LastError() { return ultimo.LastError; }

        SQLiteResult Ejecutar(string rfc, string usuario, string password, string sql, int tipo)
        {
            var r = new SQLiteResult();
            var cuenta = Datos.Cuenta(rfc, usuario, password);
            if (cuenta == null)
                r.LastError = "Usuario o contraseña incorrectos";
            else
                try
                {
                    using (var cn = Datos.AbrirCuenta(cuenta))
                    {
                        if (tipo == 0)
                            r.Table = Datos.Tabla(cn, sql);
                        else
                            Datos.Ejecutar(cn, sql);
                        if (tipo == 2) r.LastID = (long)Datos.Escalar(cn, "SELECT last_insert_rowid()");
                    }
                    r.IsOk = true;
                }
                catch (Exception ex)
                {
                    r.LastError = ex.Message;
                }
            return ultimo = r;
        }
    }
}
