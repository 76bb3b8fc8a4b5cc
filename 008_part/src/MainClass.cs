/*
 * Relays queries stored in a cloud SQLite table to SQL Server and writes the answers back. Main
 * connects both services, reads the device id from cfd_datos and passes it to respondeQuery. That
 * method runs each unanswered query addressed to the device and stores the result as XML in its
 * row.
 */
using System;
using SQLCloud;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Data;

public class MainClass
{
    public SQLCloud.SQLCloud sqlite;
    public SQLCloud.SQLServerTools sql;
    public string ConnectionString;
    public MainClass()
    {
        sqlite = new SQLCloud.SQLCloud();
        sql = new SQLCloud.SQLServerTools();
        ConnectionString = "";
    }

    public void Main()
    {
        try
        {
            System.Console.WriteLine("Enviando mensaje");

            sql.SetConnection(ConnectionString);
            sqlite.StartSQLCloud("YOUR_SQLCLOUD_USER", "YOUR_SQLCLOUD_KEY");
            // A non-empty errorMensaje after StartSQLCloud ends the run before any table is read.
            if (!String.IsNullOrEmpty(sqlite.errorMensaje()))
            {
                System.Console.WriteLine("Error en servicio: " + sqlite.errorMensaje());
                return;
            }
            var validaid = sql.SQLTable("SELECT iddispositivo FROM cfd_datos", ConnectionString);
            if (validaid.Rows.Count == 0)
            {
                System.Console.WriteLine("No se han definido datos en la nube");
                return;
            }
            // Only the first row's iddispositivo is used, even when cfd_datos has several rows.
            respondeQuery(Conversions.ToString(validaid.Rows[0]["iddispositivo"]));
        }
        catch (Exception ex)
        {
            System.Console.WriteLine("Error general: " + ex.ToString());
        }


    }

    public string respondeQuery(string dispositivo)
    {

        string salida = default(string);
        // Single quotes are doubled to keep the id inside the SQL literal, so O'Neil becomes
        // O''Neil, and a null id becomes empty.
        string receptor = (dispositivo ?? "").Replace("'", "''");
        // IFNULL counts a null contestado as unanswered.
        DataTable enviados = sqlite.SQLSelectAsDataTable("SELECT * FROM sqlresult WHERE receptor = '" + receptor + "' AND IFNULL(contestado, 0) = 0");

        foreach (DataRow item in enviados.Rows)
        {
            DataTable respond;
            try
            {
                respond = sql.SQLTable(Conversions.ToString(item["sqlquery"]), ConnectionString);
            }
            catch (Exception ex)
            {
                // A query that fails stays unanswered; the queries after it are still answered.
                System.Console.WriteLine("Error en query: " + ex.Message);
                continue;
            }

            var sw = new System.IO.StringWriter();

            respond.WriteXml(sw);

            var result = sw.ToString();

            // Setting contestado to 1 on the row with this id keeps it out of the next select.
            sqlite.CreateUpdate("sqlresult", "id = " + Conversions.ToString(item["id"]));
            sqlite.AddField("sqlresult", result);
            sqlite.AddField("contestado", 1d);
            sqlite.Exec();
        }

        return salida;
    }


}
