// Stand-in for the SOAP web services the parts call (ConsultaCadastro, ConsultaNFe, ConsultaCTe, the CT-e Service),
// which can't be had here: an HttpListener on 127.0.0.1:8089 answering SOAP 1.1 document/literal (http://tempuri.org/)
// from the request and the data folder named on the command line. Usage: mono SoapServices.exe DATA_DIR [PORT]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Xml.Linq;

namespace SoapServices
{
    static class Program
    {
        public static readonly XNamespace Tns = "http://tempuri.org/";
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        public static string DataDir;
        // Operation name (the body's element) -> handler: takes the request element, returns the content of <OpResponse>.
        public static readonly Dictionary<string, Func<XElement, object>> Operations = new Dictionary<string, Func<XElement, object>>();

        // The text of the request's child element `name` (null if absent).
        public static string Arg(XElement req, string name) => (string)req.Element(Tns + name);

        // <OpResult>value</OpResult> for the request element <Op>.
        public static XElement Result(XElement req, object value) => new XElement(Tns + req.Name.LocalName + "Result", value);

        static void Main(string[] args)
        {
            DataDir = Path.GetFullPath(args.Length > 0 ? args[0] : ".");
            // Each service is a static class with a public static Register() that adds its operations.
            foreach (var t in typeof(Program).Assembly.GetTypes())
                t.GetMethod("Register", BindingFlags.Public | BindingFlags.Static, null, Type.EmptyTypes, null)?.Invoke(null, null);
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + (args.Length > 1 ? args[1] : "8089") + "/");
            listener.Start();
            Console.WriteLine("SoapServices on " + listener.Prefixes.First() + " data " + DataDir + ": " + string.Join(", ", Operations.Keys));
            while (true)
            {
                var ctx = listener.GetContext();
                try { Answer(ctx); }
                catch (Exception e) { Console.Error.WriteLine(e); }
            }
        }

        static void Answer(HttpListenerContext ctx)
        {
            XElement body;
            int status = 200;
            try
            {
                if (ctx.Request.HttpMethod != "POST") throw new Exception("POST a SOAP 1.1 request");
                var req = XDocument.Load(ctx.Request.InputStream).Root.Element(Soap + "Body").Elements().First();
                if (!Operations.TryGetValue(req.Name.LocalName, out var op)) throw new Exception("Unknown operation " + req.Name.LocalName);
                body = new XElement(Tns + req.Name.LocalName + "Response", op(req));
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                status = 500;
                body = new XElement(Soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", e.Message));
            }
            var env = new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", body));
            var bytes = Encoding.UTF8.GetBytes(new XDeclaration("1.0", "utf-8", null) + env.ToString(SaveOptions.DisableFormatting));
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = "text/xml; charset=utf-8";
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }
    }
}
