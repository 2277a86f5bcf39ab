// Stand-in for the template store web service that the report distributor's client calls. It
// serves, on 127.0.0.1 at the port it is given, only the routes the client uses:
//   GET products/, templates/, templateupdates/{product code}, statistics/, AggregateStatistics/,
//       SIRCUsageAggregateStatistics/, templatedownload/{id}
//   POST BackofficeProduct, BackofficeTemplatePushDirective (each answers the new id)
//   DELETE BackofficeTemplatePushDirective/{id}
// The templates are the report files (*.al_) of its folder, in name order from id 1, those of a
// subfolder making up the template pack of that name. Products, push directives and the download
// log live in memory; the SIRC usage statistics are counted from sirc_actions.log in the folder,
// one action a line: environment|action name|action type|yyyy-MM-dd. Given bearer tokens, it
// answers 401 to a request that carries none of them.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace TemplateStore
{
    public class TemplateStoreServer : IDisposable
    {
        class Product { public int id; public string ProductName; public string Code; }
        class Directive { public int id; public int ProductId; public int TemplateId; public string TargetConnectionName; public string TargetReportManagerFolder; }
        class Template { public int id; public string Name; public string Pack; public string Path; }

        readonly HttpListener _listener = new HttpListener();
        readonly string _folder;
        readonly string[] _tokens;
        readonly List<Product> _products = new List<Product>();
        readonly List<Directive> _directives = new List<Directive>();
        readonly List<int> _downloads = new List<int>();
        readonly object _lock = new object();
        int _nextProduct = 1, _nextDirective = 1;

        public TemplateStoreServer(int port, string templateFolder, params string[] bearerTokens)
        {
            _folder = templateFolder;
            _tokens = bearerTokens;
            _listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
        }

        public void Start()
        {
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            _listener.Close();
        }

        public static void Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("TemplateStore.exe <port> <template folder> [bearer token ...]");
                return;
            }
            using (var server = new TemplateStoreServer(int.Parse(args[0]), args[1], args.Skip(2).ToArray()))
            {
                server.Start();
                Console.WriteLine("Template store on http://127.0.0.1:{0}/ serving {1}; Enter stops it.", args[0], args[1]);
                Console.ReadLine();
            }
        }

        void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Answer(context));
            }
        }

        void Answer(HttpListenerContext context)
        {
            var response = context.Response;
            try
            {
                string auth = context.Request.Headers["Authorization"] ?? "";
                if (_tokens.Length > 0 && !_tokens.Any(t => auth == "Bearer " + t))
                    Send(response, 401, null);
                else
                    lock (_lock) Route(context.Request, response);
            }
            catch (FormatException)
            {
                Send(response, 400, null);
            }
            catch (Exception e)
            {
                Send(response, 500, JsonConvert.SerializeObject(e.Message));
            }
        }

        void Route(HttpListenerRequest request, HttpListenerResponse response)
        {
            // The route is the last one or two path segments, whatever base path comes before.
            string[] path = request.Url.AbsolutePath.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Select(Uri.UnescapeDataString).ToArray();
            int at = Array.FindLastIndex(path, s => Routes.Contains(s, StringComparer.OrdinalIgnoreCase));
            string route = at < 0 ? "" : path[at].ToLowerInvariant();
            string arg = at >= 0 && at + 1 < path.Length ? path[at + 1] : "";
            string method = request.HttpMethod;

            if (method == "GET" && route == "products") SendJson(response, _products);
            else if (method == "GET" && route == "templates") SendJson(response, Templates().Select(t => new { t.id, t.Name, Description = "" }));
            else if (method == "GET" && route == "templateupdates") SendJson(response, TemplateUpdates(arg));
            else if (method == "GET" && route == "statistics") SendJson(response, DownloadCounts());
            else if (method == "GET" && route == "aggregatestatistics") SendJson(response, AggregateCounts());
            else if (method == "GET" && route == "sircusageaggregatestatistics") SendJson(response, SircUsage());
            else if (method == "GET" && route == "templatedownload") Download(response, int.Parse(arg));
            else if (method == "POST" && route == "backofficeproduct") SendJson(response, CreateProduct(Body(request)));
            else if (method == "POST" && route == "backofficetemplatepushdirective") SendJson(response, CreateDirective(Body(request)));
            else if (method == "DELETE" && route == "backofficetemplatepushdirective" && _directives.RemoveAll(d => d.id == int.Parse(arg)) > 0) SendJson(response, int.Parse(arg));
            else Send(response, 404, null);
        }

        static readonly string[] Routes = { "products", "templates", "templateupdates", "statistics", "AggregateStatistics",
            "SIRCUsageAggregateStatistics", "templatedownload", "BackofficeProduct", "BackofficeTemplatePushDirective" };

        List<Template> Templates()
        {
            return Directory.GetFiles(_folder, "*.al_").Select(f => new { File = f, Pack = "" })
                .Concat(Directory.GetDirectories(_folder).SelectMany(d => Directory.GetFiles(d, "*.al_").Select(f => new { File = f, Pack = Path.GetFileName(d) })))
                .OrderBy(f => f.File, StringComparer.Ordinal)
                .Select((f, i) => new Template { id = i + 1, Name = Path.GetFileNameWithoutExtension(f.File), Pack = f.Pack, Path = f.File })
                .ToList();
        }

        IEnumerable<object> TemplateUpdates(string productCode)
        {
            var templates = Templates();
            return from d in _directives
                   join p in _products on d.ProductId equals p.id
                   join t in templates on d.TemplateId equals t.id
                   where productCode == "" || p.Code == productCode
                   select new
                   {
                       t.id, t.Name, Description = "", ConnectionName = d.TargetConnectionName, FolderName = d.TargetReportManagerFolder,
                       TemplatePackName = t.Pack, TemplatePackDescription = "", TemplatePushDirectiveId = d.id
                   };
        }

        IEnumerable<object> DownloadCounts()
        {
            var templates = Templates();
            return from id in _downloads
                   join t in templates on id equals t.id
                   group t by t.id into g
                   select new { count = g.Count(), name = g.First().Name, id = g.Key };
        }

        IEnumerable<object> AggregateCounts()
        {
            var templates = Templates();
            return (from id in _downloads
                    join d in _directives on id equals d.TemplateId
                    join p in _products on d.ProductId equals p.id
                    join t in templates on id equals t.id
                    group id by new { p.ProductName, TemplateName = t.Name } into g
                    select new { DownloadCount = g.Count(), g.Key.ProductName, g.Key.TemplateName })
                   .OrderByDescending(s => s.DownloadCount).ThenBy(s => s.ProductName).ThenBy(s => s.TemplateName);
        }

        IEnumerable<object> SircUsage()
        {
            string log = Path.Combine(_folder, "sirc_actions.log");
            if (!File.Exists(log)) return new object[0];
            return File.ReadAllLines(log).Where(l => l.Trim().Length > 0).Select(l => l.Split('|'))
                .Select(f => new { Environment = f[0], Name = f[1], Type = f[2], Date = DateTime.ParseExact(f[3], "yyyy-MM-dd", CultureInfo.InvariantCulture) })
                .GroupBy(a => new { a.Environment, a.Name, a.Type, a.Date.Month, a.Date.Year })
                .OrderByDescending(g => g.Count())
                .Select(g => new
                {
                    Count = g.Count().ToString(), StatName = g.Key.Name, EnvironmentName = g.Key.Environment,
                    Month = g.Key.Month.ToString(), Year = g.Key.Year.ToString(), StatActionType = g.Key.Type
                });
        }

        void Download(HttpListenerResponse response, int id)
        {
            Template template = Templates().FirstOrDefault(t => t.id == id);
            if (template == null)
            {
                Send(response, 404, null);
                return;
            }
            _downloads.Add(id);
            byte[] content = File.ReadAllBytes(template.Path);
            response.StatusCode = 200;
            response.ContentType = "application/octet-stream";
            response.ContentLength64 = content.Length;
            response.OutputStream.Write(content, 0, content.Length);
            response.Close();
        }

        int CreateProduct(JObject body)
        {
            var product = new Product { id = _nextProduct++, ProductName = (string)body["Name"], Code = (string)body["Code"] };
            _products.Add(product);
            return product.id;
        }

        int CreateDirective(JObject body)
        {
            var directive = new Directive
            {
                id = _nextDirective++,
                ProductId = int.Parse((string)body["ProductId"]),
                TemplateId = int.Parse((string)body["TemplateId"]),
                TargetConnectionName = (string)body["TargetConnectionName"],
                TargetReportManagerFolder = (string)body["TargetReportManagerFolder"]
            };
            _directives.Add(directive);
            return directive.id;
        }

        static JObject Body(HttpListenerRequest request)
        {
            using (var reader = new StreamReader(request.InputStream, Encoding.UTF8))
            {
                try { return JObject.Parse(reader.ReadToEnd()); }
                catch (JsonException e) { throw new FormatException(e.Message); }
            }
        }

        static void SendJson(HttpListenerResponse response, object value)
        {
            Send(response, 200, JsonConvert.SerializeObject(value));
        }

        static void Send(HttpListenerResponse response, int status, string json)
        {
            response.StatusCode = status;
            byte[] body = Encoding.UTF8.GetBytes(json ?? "");
            response.ContentType = "application/json";
            response.ContentLength64 = body.Length;
            response.OutputStream.Write(body, 0, body.Length);
            response.Close();
        }
    }
}
