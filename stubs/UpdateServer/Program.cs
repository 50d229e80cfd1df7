// Stand-in for the update web service (ASMX "CheckForUpdate/Check.asmx", SOAP 1.1 methods Check and
// CheckAAA, namespace http://www.updates.example/Diagnostics) that 046 EvdavikInternetUpdate
// (CheckForUpdateService) asks; the real server is not available. It compares the version the client
// sends with the newest version it is set up with: when that is newer it answers with the newest
// version, message, download url/size/date and changelog, otherwise only with a message. It also
// serves the offered file (GET <url>download/<file>) that 014's DownloadForm fetches, and takes the error
// reports 014's Remoting.Send posts (POST <url>ErrorReport, kept in Reports).
// Usage: mono UpdateServer.exe [url] [newestVersion] [downloadFile]  (defaults: App.config appSettings
// UpdateServerUrl, NewestVersion, DownloadFile). The client's address is its CheckForUpdateUrl setting.
using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace UpdateServer
{
    public class Server : IDisposable
    {
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static readonly XNamespace Svc = "http://www.updates.example/Diagnostics";
        static readonly XNamespace Typ = "http://www.evdavik.de/diagnostics";

        readonly HttpListener listener = new HttpListener();
        public string Url { get; }
        public Version Newest { get; }
        public string DownloadFile { get; }
        public readonly System.Collections.Concurrent.ConcurrentQueue<string> Reports = new System.Collections.Concurrent.ConcurrentQueue<string>();

        public Server(string url, string newestVersion, string downloadFile)
        {
            Url = url.EndsWith("/") ? url : url + "/";
            Newest = new Version(newestVersion);
            DownloadFile = downloadFile;
            listener.Prefixes.Add(Url);
        }

        public void Start()
        {
            listener.Start();
            listener.BeginGetContext(OnContext, null);
        }

        void OnContext(IAsyncResult ar)
        {
            HttpListenerContext ctx;
            try { ctx = listener.EndGetContext(ar); listener.BeginGetContext(OnContext, null); }
            catch (Exception) { return; }   // stopped
            // Any exception from Handle gives status 500 with the exception's message as plain
            // text, whereas an ASMX service answers a failed SOAP call with a SOAP fault envelope
            // in text/xml.
            try { Handle(ctx); }
            catch (Exception ex) { ctx.Response.StatusCode = 500; Write(ctx.Response, "text/plain", Encoding.UTF8.GetBytes(ex.Message)); }
        }

        void Handle(HttpListenerContext ctx)
        {
            var path = ctx.Request.Url.AbsolutePath;
            if (ctx.Request.HttpMethod == "GET" && path.Contains("/download/") && File.Exists(DownloadFile)
                && Path.GetFileName(path) == Path.GetFileName(DownloadFile))
            {
                Write(ctx.Response, "application/octet-stream", File.ReadAllBytes(DownloadFile));
                return;
            }
            if (ctx.Request.HttpMethod != "POST") { ctx.Response.StatusCode = 404; ctx.Response.Close(); return; }
            if (path.EndsWith("/ErrorReport"))
            {
                using (var r = new StreamReader(ctx.Request.InputStream)) Reports.Enqueue(r.ReadToEnd());
                Write(ctx.Response, "text/plain", Encoding.UTF8.GetBytes("OK"));
                return;
            }
            // The method answered is the local name of the Body's first element, and the
            // SOAPAction header is never read, whereas ASMX by default routes a SOAP 1.1 request
            // by that header.
            var call = XDocument.Load(ctx.Request.InputStream).Root.Element(Soap + "Body").Elements().First();
            var product = call.Elements().First(e => e.Name.LocalName == "product");
            var version = product.Elements().FirstOrDefault(e => e.Name.LocalName == "productversion");
            var sent = ReadVersion(version);
            // answer the inherited members and the version parts in the namespaces the client's serializer used
            XNamespace b = version?.Name.Namespace ?? Typ, v = version?.Elements().FirstOrDefault()?.Name.Namespace ?? b;
            var productid = (string)product.Elements().FirstOrDefault(e => e.Name.LocalName == "productid");
            var result = new XElement(Svc + (call.Name.LocalName + "Result"), new XElement(b + "productid", productid));
            if (sent < Newest)
            {
                var file = File.Exists(DownloadFile) ? new FileInfo(DownloadFile) : null;
                result.Add(new XElement(b + "productversion",
                        new XElement(v + "major", Newest.Major), new XElement(v + "minor", Newest.Minor),
                        new XElement(v + "build", Math.Max(0, Newest.Build)), new XElement(v + "revision", Math.Max(0, Newest.Revision))),
                    new XElement(Typ + "message", "Version " + Newest + " is available."),
                    new XElement(Typ + "downloadurl", file == null ? "" : Url + "download/" + file.Name),
                    new XElement(Typ + "downloadsize", file == null ? 0 : file.Length),
                    new XElement(Typ + "releasedate", XmlConvert.ToString(file == null ? DateTime.Today : file.LastWriteTime, XmlDateTimeSerializationMode.RoundtripKind)),
                    new XElement(Typ + "changelog", ""));
            }
            else
                result.Add(new XElement(Typ + "message", "Your version " + sent + " is up to date."));
            var answer = new XDocument(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap),
                new XElement(Soap + "Body", new XElement(Svc + (call.Name.LocalName + "Response"), result))));
            Write(ctx.Response, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(answer.ToString(SaveOptions.DisableFormatting)));
        }

        static Version ReadVersion(XElement v)
        {
            if (v == null) return new Version(0, 0);
            Func<string, int> part = n => (int?)v.Elements().FirstOrDefault(e => e.Name.LocalName == n) ?? 0;
            return new Version(part("major"), part("minor"), part("build"), part("revision"));
        }

        static void Write(HttpListenerResponse r, string type, byte[] data)
        {
            r.ContentType = type;
            r.ContentLength64 = data.Length;
            r.OutputStream.Write(data, 0, data.Length);
            r.Close();
        }

        public void Dispose() { listener.Close(); }
    }

    internal static class Program
    {
        private static void Main(string[] args)
        {
            var s = ConfigurationManager.AppSettings;
            using (var server = new Server(args.Length > 0 ? args[0] : s["UpdateServerUrl"] ?? "http://localhost:8766/",
                args.Length > 1 ? args[1] : s["NewestVersion"] ?? "1.0.0.0", args.Length > 2 ? args[2] : s["DownloadFile"]))
            {
                server.Start();
                Console.WriteLine("Update server stand-in at " + server.Url + " (newest version " + server.Newest + "); Enter ends");
                if (Console.ReadLine() == null) System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
        }
    }
}
