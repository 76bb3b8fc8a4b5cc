/*
 * Runs a background sync service. Main starts a local web server and two endless worker threads.
 * One thread asks for pending queries every 15 seconds. The other thread works in five-minute
 * cycles: it records a heartbeat in econfig, reads cloud credentials from cfd_datos, starts the
 * cloud connection, asks the device record which optional modules are enabled, and then runs a
 * fixed list of upload and download jobs. Each job is a named RunFromDatabase call whose returned
 * text, and any exception, goes through logErrorFile to a daily file and the console.
 * ConnectionString and POS must be set before Main, and both threads share ConnectionString, Uid,
 * Estacion and AppPath.
 */
using System;
using System.Runtime.CompilerServices;
using System.Threading;
using global::Microsoft.VisualBasic;
using global::Microsoft.VisualBasic.CompilerServices;

public class MainClass
{
	/// <summary>
	/// Set by the caller before Main, since the constructor leaves it unset. Main, both threads and
	/// every RunFromDatabase call use it.
	/// </summary>
	public string ConnectionString;
	/// <summary>
	/// Held as object and used only through late binding, so StartSQLCloud and errorMensaje are
	/// looked up by name at run time in each cycle.
	/// </summary>
	public object SQLCloudNew;
	/// <summary>
	/// Also left unset by the constructor and used through late binding. The reply from its
	/// obtenerDispositivo decides which optional modules run.
	/// </summary>
	public object POS;
	public string Uid;
	public string Estacion;
	public string AppPath;
	/// <summary>
	/// Module flags filled from the device reply in cloudOperations. They are only ever set to
	/// true, so a module once enabled keeps running in every later cycle of this instance.
	/// </summary>
	public bool ventas;
	public bool facturas;
	public bool pedidos;
	public bool productos;
	public bool masterproductos;
	/// <summary>
	/// Shared helper for the econfig heartbeat and the cfd_datos read. Main sets its connection
	/// before the worker threads start.
	/// </summary>
	public SQLCloud.SQLServerTools sql;
	public Thread tr;
	public Thread tr1;
	public SQLCloud.WebServer Servidor;

	public MainClass() : base()
	{
		this.SQLCloudNew = new SQLCloud.SQLCloud();
		//Cuenta de usuario y estación para servicio
		this.Uid = "SYS";
		this.Estacion = "SYS";

		// Empty by default, so the web root becomes \interface\ and log files are written as \Log
		// plus the date on the current drive, unless the caller sets it first.
		this.AppPath = "";
		this.ventas = false;
		this.facturas = false;
		this.pedidos = false;
		this.productos = false;
		this.masterproductos = false;
		this.sql = new SQLCloud.SQLServerTools();
	}

	/// <summary>
	/// Returns as soon as both threads are started. Threads are foreground by default and these
	/// loop forever, so they keep the process alive.
	/// </summary>
	public void Main()
	{
		try
		{
			this.Servidor = new SQLCloud.WebServer();
			// A failure here is written only to the console, and startup continues without the web
			// server.
			this.Servidor.startServer(54000, this.AppPath + "\\interface\\");
		}
		catch (Exception ex)
		{
			Console.WriteLine("Error al iniciar servicio WEB: " + ex.ToString());
		}

		// The connection must be set before cloudOperations starts, because its first cycle uses
		// sql right away.
		this.sql.SetConnection(this.ConnectionString);
		this.logErrorFile("Iniciando servicio");
		this.tr = new Thread(new ThreadStart(this.cloudOperations));
		this.tr.Start();

		this.tr1 = new Thread(new ThreadStart(this.enviaQuerys));
		this.tr1.Start();
	}

	/// <summary>
	/// Runs on tr1 with its own SQLCloudTools instance. The text returned by ENVIAQUERYS is not
	/// logged, only exceptions are, and the loop never ends.
	/// </summary>
	public void enviaQuerys()
	{
		SQLCloud.SQLCloudTools tools = new SQLCloud.SQLCloudTools();
		while (true)
		{
			try
			{
				tools.RunFromDatabase("ENVIAQUERYS", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath);
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error a solicitar Querys: " + ex.ToString());
			}
			// 15000 ms, so the request repeats every 15 seconds plus however long the call itself
			// takes.
			Thread.Sleep(15000);
		}
	}

	/// <summary>
	/// Runs on tr. Each cycle is five minutes of sleep plus the run time of its steps. Nearly every
	/// step has its own try, so one failing step does not stop the next.
	/// </summary>
	public void cloudOperations()
	{
		SQLCloud.SQLCloudTools cloud = new SQLCloud.SQLCloudTools();
		while (true)
		{
			object d;
			try
			{
				try
				{
					this.logErrorFile("Eliminando archivos temporales");
					this.logErrorFile(cloud.RunFromDatabase("ELIMINATEMPORALES", this.ConnectionString, "",
						this.Uid, this.Estacion, this.AppPath));
				}
				catch (Exception ex)
				{
					this.logErrorFile("Error al enviar cobranza a la nube: " + ex.ToString());
				}
				try
				{
					// Once the column exists the ALTER TABLE only answers its error text, and the
					// timestamp is saved on every cycle.
					this.sql.SQLExec("ALTER TABLE econfig ADD servicelasttime SMALLDATETIME");
					// The where clause 1 = 1 matches every row, so each econfig row gets the same
					// timestamp.
					this.sql.CreateUpdate("econfig", "1 = 1");
					this.sql.AddField("servicelasttime", DateAndTime.Now.ToString("yyyyMMdd HH:mm:ss"));
					this.sql.Exec();
				}
				catch (Exception)
				{
					this.logErrorFile("Error al registrar el ultima actualizacion del servicio");
				}

				// Only row 0 of cfd_datos is used below. With no rows, the cycle sleeps five
				// minutes and skips everything after it, including the jobs outside the outer try.
				d = this.sql.SQLTable("SELECT * FROM cfd_datos", this.ConnectionString);

				if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(NewLateBinding.LateGet(d, null, "Rows", new object[0], null, null, null), null, "Count", new object[0], null, null, null), 0, false))
				{
					Thread.Sleep(300000);
					continue;
				}

				object[] arguments = new object[]
				{
					RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateGet(d, null, "Rows", new object[] { 0 }, null, null, null),
						new object[] { "usuarioAzure" }, null)),
					RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(NewLateBinding.LateGet(d, null, "Rows", new object[] { 0 }, null, null, null),
						new object[] { "passwordazure" }, null))
				};
				// LateCall passes both credentials by reference. Afterwards each copyBack entry
				// stays true only if the target parameter was by reference, and only then is the
				// possibly changed value written back into row 0 of d.
				bool[] copyBack = new bool[] { true, true };
				NewLateBinding.LateCall(this.SQLCloudNew, null, "StartSQLCloud", arguments, null, null, copyBack, true);
				if (copyBack[0])
				{
					NewLateBinding.LateIndexSetComplex(NewLateBinding.LateGet(d, null, "Rows", new object[] { 0 }, null, null, null),
						new object[] { "usuarioAzure", RuntimeHelpers.GetObjectValue(arguments[0]) }, null, true, true);
				}
				if (copyBack[1])
				{
					NewLateBinding.LateIndexSetComplex(NewLateBinding.LateGet(d, null, "Rows", new object[] { 0 }, null, null, null),
						new object[] { "passwordazure", RuntimeHelpers.GetObjectValue(arguments[1]) }, null, true, true);
				}

				if (!string.IsNullOrEmpty(Conversions.ToString(NewLateBinding.LateGet(this.SQLCloudNew, null, "errorMensaje", new object[0],
					null, null, null))))
				{
					this.logErrorFile(Conversions.ToString(Operators.ConcatenateObject("Error en servicio: ",
						NewLateBinding.LateGet(this.SQLCloudNew, null, "errorMensaje", new object[0], null, null, null))));
					// The rest of this cycle is skipped; the next cycle, five minutes later, starts
					// the cloud connection again.
					Thread.Sleep(300000);
					continue;
				}
				// The device is looked up by rfcAzure and iddispositivo from row 0, and the reply
				// is a colon-separated string.
				string dispositivo = Conversions.ToString(NewLateBinding.LateGet(this.POS, null, "obtenerDispositivo", new object[]
				{
					NewLateBinding.LateIndexGet(NewLateBinding.LateGet(d, null, "Rows", new object[] { 0 }, null, null, null),
						new object[] { "rfcAzure" }, null).ToString(),
					NewLateBinding.LateIndexGet(NewLateBinding.LateGet(d, null, "Rows", new object[] { 0 }, null, null, null),
						new object[] { "iddispositivo" }, null).ToString()
				}, null, null, null));
				// Any reply containing "Error:" is logged and skips the rest of this cycle; the
				// device is asked again in the next five-minute cycle.
				if (dispositivo.IndexOf("Error:") >= 0)
				{
					this.logErrorFile(dispositivo);
					Thread.Sleep(300000);
					continue;
				}
				// Fields 6 to 10 hold the module switches, so the reply needs at least 11 fields.
				// A shorter reply throws, the outer catch logs it as a service error, and the
				// cycle goes on to the fixed jobs below. For example, a reply whose fields 6 and 7
				// are "1" and the rest "0" turns on ventas and facturas, so DESCARGAVENTAS and
				// DESCARGAFACTURAS run.
				string[] campos = dispositivo.Split(new char[]
				{
					':'
				});
				if (campos[6] == "1")
				{
					this.ventas = true;
				}
				if (campos[7] == "1")
				{
					this.facturas = true;
				}
				if (campos[8] == "1")
				{
					this.pedidos = true;
				}
				if (campos[9] == "1")
				{
					this.productos = true;
				}
				if (campos[10] == "1")
				{
					this.masterproductos = true;
				}
				// Optional modules run in this order: SKU download, sales download, invoice
				// download, product upload. Each failure is logged and the next module still runs.
				if (this.productos)
				{
					try
					{
						this.logErrorFile(cloud.RunFromDatabase("DESCARGASKUS", this.ConnectionString, "",
							this.Uid, this.Estacion, this.AppPath));
					}
					catch (Exception ex)
					{
						this.logErrorFile("Error al salvar ventas: " + ex.ToString());
					}
				}
				if (this.ventas)
				{
					try
					{
						this.logErrorFile(cloud.RunFromDatabase("DESCARGAVENTAS", this.ConnectionString, "",
							this.Uid, this.Estacion, this.AppPath));
					}
					catch (Exception ex)
					{
						this.logErrorFile("Error en descargaVentas: " + ex.ToString());
					}
				}
				if (this.facturas)
				{
					try
					{
						this.logErrorFile(cloud.RunFromDatabase("DESCARGAFACTURAS", this.ConnectionString, "",
							this.Uid, this.Estacion, this.AppPath));
					}
					catch (Exception ex)
					{
						this.logErrorFile("Error al salvar ventas: " + ex.ToString());
					}
				}
				if (this.masterproductos)
				{
					try
					{
						this.logErrorFile(cloud.RunFromDatabase("SUBEPRODUCTOS", this.ConnectionString, "",
							this.Uid, this.Estacion, this.AppPath));
					}
					catch (Exception ex)
					{
						this.logErrorFile("Error subir productos: " + ex.ToString());
					}
				}
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error en SERVICIO: " + ex.ToString());
			}
			// The steps from here on sit outside the outer try, so they still run after a device
			// or module failure caught above, but not in a cycle skipped above.
			try
			{
				// Each fixed job logs a label, runs its named job and logs the text it returns.
				// They run in this order in every cycle that gets this far.
				this.logErrorFile("Enviando ventas a Azure");
				this.logErrorFile(cloud.RunFromDatabase("SALVAVENTASAZURE", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al salvar ventas: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Actualizando hora del dispositovo");
				this.logErrorFile(cloud.RunFromDatabase("ACTUALIZADISPOSITIVOS", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al salvar ventas: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Recuperando mensajes");
				this.logErrorFile(cloud.RunFromDatabase("RECUPERAMENSAJES", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al recuperar mensajes: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Descargando upgrades");
				this.logErrorFile(cloud.RunFromDatabase("DESCARGAUPGRADES", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al descargar upgrades: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Subiendo movimientos de inventario");
				this.logErrorFile(cloud.RunFromDatabase("SUBEKARDEX", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error subir kardex: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Subiendo movimientos de inventario");
				this.logErrorFile(cloud.RunFromDatabase("SUBEEXISTENCIA", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error subir kardex: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Subiendo movimientos de inventario");
				this.logErrorFile(cloud.RunFromDatabase("DESCARGAPUBLICIDAD", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error subir kardex: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Enviando traspasos a la nube");
				this.logErrorFile(cloud.RunFromDatabase("ENVIATRASPASOS", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error enviar traspasos a la nube: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Recibiendo traspasos de la nube");
				this.logErrorFile(cloud.RunFromDatabase("RECIBETRASPASOS", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error recibir traspasos de la nube: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Envia las ventas al concentrador general");
				this.logErrorFile(cloud.RunFromDatabase("CONVENTAS", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al enviar ventas: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Envia las ventas al concentrador general");
				this.logErrorFile(cloud.RunFromDatabase("CONKARDEX", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al enviar ventas: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Enviando entradas a la nube");
				this.logErrorFile(cloud.RunFromDatabase("ENVIAENTRADAS", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al enviar entradas a la nube: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Enviando salidas a la nube");
				this.logErrorFile(cloud.RunFromDatabase("ENVIASALIDAS", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al enviar salidas a la nube: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Enviando compras a la nube");
				this.logErrorFile(cloud.RunFromDatabase("ENVIACOMPRAS", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al enviar compras a la nube: " + ex.ToString());
			}
			try
			{
				this.logErrorFile("Enviando cobranza a la nube");
				this.logErrorFile(cloud.RunFromDatabase("ENVIACOBRANZA", this.ConnectionString, "",
					this.Uid, this.Estacion, this.AppPath));
			}
			catch (Exception ex)
			{
				this.logErrorFile("Error al enviar cobranza a la nube: " + ex.ToString());
			}
			// Five minutes between cycles, the same wait used by the three early exits above
			// before they continue.
			Thread.Sleep(300000);
		}
	}

	/// <summary>
	/// Both threads call this. The clock is read separately for the file name and for the line
	/// prefix.
	/// </summary>
	public void logErrorFile(string sData)
	{
		sData += "\r\n";
		// One file per day: the name is AppPath followed by \Log and the current date as yyyyMMdd,
		// then .txt.
		object logPath = string.Format("{0}\\Log{1:yyyyMMdd}.txt", this.AppPath, DateAndTime.Now);
		try
		{
			// A failed append is dropped without notice, and the console copy below is still
			// written.
			System.IO.File.AppendAllText(Conversions.ToString(logPath), DateAndTime.Now.ToString() + " --- " + sData);
		}
		catch (Exception)
		{
		}
		Console.Write(DateAndTime.Now.ToString() + " --- " + sData);
	}
}
