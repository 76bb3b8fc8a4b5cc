// Stand-in for the cloud web services the parts reach through their generated SOAP clients
// (SQLiteWeb, poscloud serverService and pos, fileOnTheWeb and Registros2012, and the recharge,
// bill-payment and update services of 027: TiempoAire, PagosServicios, wsActualizar). One
// HttpListener on 127.0.0.1 serves one path per service; a small SOAP 1.1 dispatcher calls the public
// method named by the request element of the service object, with its parameters taken by name, and
// writes the result as the clients expect it (document/literal, wrapped). It also serves
// fileOnTheWeb's download folder at /filesWebService/. Data: SQLite files under $STUBS_DATA/cloud.
// Usage: mono bin/CloudStandIn.exe [port]   (default 58000)
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Web.Services;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;

namespace CloudStandIn
{
    /// <summary>
    /// Answers SOAP 1.1 calls for every service path from one HttpListener and runs each request on
    /// the thread pool, but it invokes all service methods under one shared lock, so calls run one
    /// at a time, unlike a hosted ASMX service, which handles requests concurrently.
    /// </summary>
    static class Program
    {
        const string Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        public static string Direccion;
        static readonly Dictionary<string, object> servicios = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "/SQLiteWeb.asmx", new SQLiteWeb() },
            { "/serverService.asmx", new ServerService() },
            { "/pos.asmx", new Pos() },
            { "/fileOnTheWeb.asmx", new FileOnTheWeb() },
            { "/Registros2012.asmx", new Registros2012() },
            { "/TiempoAire.asmx", new TiempoAire() },
            { "/PagosServicios.asmx", new PagosServicios() },
            { "/wsActualizar.asmx", new WsActualizar() },
        };
        static readonly Dictionary<MethodInfo, XmlSerializer> serializadores = new Dictionary<MethodInfo, XmlSerializer>();
        static readonly object candado = new object();

        static void Main(string[] args)
        {
            Direccion = "http://127.0.0.1:" + (args.Length > 0 ? args[0] : "58000") + "/";
            var datos = Environment.GetEnvironmentVariable("STUBS_DATA");
            Datos.Iniciar(Path.Combine(string.IsNullOrEmpty(datos) ? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", ".data") : datos, "cloud"));
            var escucha = new HttpListener();
            escucha.Prefixes.Add(Direccion);
            escucha.Start();
            Console.WriteLine("Cloud stand-in on " + Direccion);
            while (true)
            {
                var c = escucha.GetContext();
                System.Threading.ThreadPool.QueueUserWorkItem(_ => Atender(c));
            }
        }

        static void Atender(HttpListenerContext c)
        {
            var archivo = FileOnTheWeb.Publicado(c.Request.Url.AbsolutePath);
            if (archivo != null)
            {
                Responder(c, 200, "application/octet-stream", File.ReadAllBytes(archivo));
                return;
            }
            object servicio;
            if (!servicios.TryGetValue(c.Request.Url.AbsolutePath, out servicio))
            {
                Responder(c, 404, "text/plain", "No existe " + c.Request.Url.AbsolutePath);
                return;
            }
            // A GET to a service path, with or without ?wsdl, returns only the class name as plain
            // text, where ASP.NET answers with its HTML help page or the WSDL.
            if (c.Request.HttpMethod != "POST")
            {
                Responder(c, 200, "text/plain", servicio.GetType().Name);
                return;
            }
            var ns = servicio.GetType().GetCustomAttribute<WebServiceAttribute>().Namespace;
            try
            {
                var peticion = XDocument.Load(c.Request.InputStream).Descendants(XName.Get("Body", Soap)).First().Elements().First();
                var metodo = servicio.GetType().GetMethod(peticion.Name.LocalName);
                if (metodo == null) throw new InvalidOperationException("Operación desconocida: " + peticion.Name.LocalName);
                var argumentos = metodo.GetParameters().Select(p => Valor(peticion.Element(XName.Get(p.Name, ns)), p.ParameterType)).ToArray();
                object resultado;
                lock (candado) resultado = metodo.Invoke(servicio, argumentos);
                Responder(c, 200, "text/xml; charset=utf-8", Sobre(w =>
                {
                    w.WriteStartElement(metodo.Name + "Response", ns);
                    if (metodo.ReturnType != typeof(void)) Serializador(metodo, ns).Serialize(w, resultado);
                    w.WriteEndElement();
                }));
            }
            catch (Exception ex)
            {
                if (ex is TargetInvocationException) ex = ex.InnerException;
                Responder(c, 500, "text/xml; charset=utf-8", Sobre(w =>
                {
                    w.WriteStartElement("soap", "Fault", Soap);
                    w.WriteElementString("faultcode", "soap:Server");
                    w.WriteElementString("faultstring", ex.Message);
                    w.WriteEndElement();
                }));
            }
        }

        static object Valor(XElement e, Type tipo)
        {
            if (e == null) return tipo.IsValueType ? Activator.CreateInstance(tipo) : null;
            if (tipo == typeof(string)) return e.Value;
            if (tipo == typeof(byte[])) return Convert.FromBase64String(e.Value);
            if (tipo == typeof(bool)) return XmlConvert.ToBoolean(e.Value);
            return Convert.ChangeType(e.Value, tipo, CultureInfo.InvariantCulture);
        }

        static XmlSerializer Serializador(MethodInfo metodo, string ns)
        {
            lock (serializadores)
            {
                XmlSerializer s;
                if (!serializadores.TryGetValue(metodo, out s))
                    serializadores[metodo] = s = new XmlSerializer(metodo.ReturnType, new XmlRootAttribute(metodo.Name + "Result") { Namespace = ns });
                return s;
            }
        }

        static string Sobre(Action<XmlWriter> cuerpo)
        {
            var sb = new StringBuilder();
            using (var w = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                w.WriteStartElement("soap", "Envelope", Soap);
                w.WriteAttributeString("xmlns", "xsi", null, "http://www.w3.org/2001/XMLSchema-instance");
                w.WriteAttributeString("xmlns", "xsd", null, "http://www.w3.org/2001/XMLSchema");
                w.WriteStartElement("soap", "Body", Soap);
                cuerpo(w);
                w.WriteEndElement();
                w.WriteEndElement();
            }
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + sb;
        }

        static void Responder(HttpListenerContext c, int estado, string tipo, string texto)
        {
            Responder(c, estado, tipo, Encoding.UTF8.GetBytes(texto));
        }

        static void Responder(HttpListenerContext c, int estado, string tipo, byte[] bytes)
        {
            try
            {
                c.Response.StatusCode = estado;
                c.Response.ContentType = tipo;
                c.Response.ContentLength64 = bytes.Length;
                c.Response.OutputStream.Write(bytes, 0, bytes.Length);
                c.Response.Close();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
        }
    }
}
