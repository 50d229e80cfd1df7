// Stand-in for the SolroTo licence server (the REST API that 029 LicenseService and 030 Host call;
// the real server is not available). It knows no licences and ALWAYS refuses: activation answers
// InvalidLicense without a licence, activation status and deactivation answer "false". Version
// lookups answer "1.0.0.0" (not "0.0.0.0", which the client takes for "offline"), so the client goes
// on to ask the activation status and is refused. api/Status says the server is up.
// Usage: mono LicenseServer.exe [http://localhost:8765/]   (the app's *.LicenseServerUrl setting)
using System;
using System.IO;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using SolroTo.Licensing.Client.Contracts;
using SolroTo.Licensing.Client.Contracts.Data;

namespace LicenseServer
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            var url = args.Length > 0 ? args[0] : "http://localhost:8765/";
            if (!url.EndsWith("/")) url += "/";
            using (var listener = new HttpListener())
            {
                listener.Prefixes.Add(url);
                listener.Start();
                Console.WriteLine("Licence server stand-in (refuses every licence) at " + url);
                while (true)
                {
                    var context = listener.GetContext();
                    using (var reader = new StreamReader(context.Request.InputStream)) reader.ReadToEnd();
                    var status = Answer(context.Request.HttpMethod, context.Request.Url.AbsolutePath.Trim('/'), out var body);
                    Console.WriteLine($"{context.Request.HttpMethod} {context.Request.Url.AbsolutePath} -> {status}");
                    context.Response.StatusCode = status;
                    var bytes = Encoding.UTF8.GetBytes(body ?? "");
                    if (context.Request.HttpMethod != "HEAD")
                    {
                        context.Response.ContentType = "application/json; charset=utf-8";
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    }
                    context.Response.Close();
                }
            }
        }

        internal static int Answer(string method, string path, out string body)
        {
            body = null;
            var parts = path.Split('/');
            if (path.Equals("api/Status", StringComparison.OrdinalIgnoreCase))
                return 200;
            if (method == "POST" && path.Equals("api/activation", StringComparison.OrdinalIgnoreCase))
            {
                body = JsonConvert.SerializeObject(new ActivationResponse { Status = ActivationStatus.InvalidLicense });
                return 200;
            }
            if (parts.Length >= 3 && parts[0] == "api" && parts[1].Equals("activation", StringComparison.OrdinalIgnoreCase)
                && (method == "GET" || method == "DELETE"))
            {
                body = "false";
                return 200;
            }
            if (method == "GET" && path.StartsWith("api/licenseinformation/VersionById/", StringComparison.OrdinalIgnoreCase))
            {
                body = "1.0.0.0";
                return 200;
            }
            return 404;
        }
    }
}
