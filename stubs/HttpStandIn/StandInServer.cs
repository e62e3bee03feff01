// Stand-in plumbing for the network services the data providers of 001 read (OData, SharePoint, GraphQL,
// Google, CouchDB, JSON by URL): a small HTTP server on 127.0.0.1 with a free port, run in the test process.
// Each service's stand-in derives from it and answers from the data it is given.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace StandIns
{
    public abstract class StandInServer : IDisposable
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly Thread _thread;

        protected StandInServer()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            BaseUrl = "http://127.0.0.1:" + port + "/";
            _listener.Prefixes.Add(BaseUrl);
            _listener.Start();
            _thread = new Thread(Serve) { IsBackground = true };
            _thread.Start();
        }

        /// <summary>http://127.0.0.1:port/</summary>
        public string BaseUrl { get; }

        /// <summary>Path and query of every request, in order.</summary>
        public List<string> Requests { get; } = new List<string>();

        /// <summary>When set, requests must carry these credentials (HTTP Basic); others get 401 with a Basic challenge.</summary>
        public NetworkCredential RequiredCredential { get; set; }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = _listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                try
                {
                    lock (Requests)
                    {
                        Requests.Add(context.Request.Url.PathAndQuery);
                    }
                    if (RequiredCredential != null && !Authorized(context.Request))
                    {
                        context.Response.AddHeader("WWW-Authenticate", "Basic realm=\"stand-in\"");
                        Reply(context, 401, "text/plain", "Anmeldung erforderlich");
                        continue;
                    }
                    Handle(context, context.Request.HttpMethod == "GET" ? null : new StreamReader(context.Request.InputStream, Encoding.UTF8).ReadToEnd());
                }
                catch (Exception e)
                {
                    try { Reply(context, 500, "text/plain", e.Message); } catch (Exception) { }
                }
            }
        }

        private bool Authorized(HttpListenerRequest request)
        {
            string header = request.Headers["Authorization"];
            if (header == null || !header.StartsWith("Basic ", StringComparison.Ordinal))
            {
                return false;
            }
            string pair = Encoding.GetEncoding("ISO-8859-1").GetString(Convert.FromBase64String(header.Substring(6)));
            return pair == RequiredCredential.UserName + ":" + RequiredCredential.Password;
        }

        /// <summary>Answers one request; <paramref name="body"/> is the request body (null for GET).</summary>
        protected abstract void Handle(HttpListenerContext context, string body);

        protected static void Reply(HttpListenerContext context, int status, string contentType, string body)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(body);
            context.Response.StatusCode = status;
            context.Response.ContentType = contentType + "; charset=utf-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.OutputStream.Close();
        }

        /// <summary>Writes a value (null, bool, number, string, IDictionary, IEnumerable) as JSON.</summary>
        public static string Json(object value)
        {
            var sb = new StringBuilder();
            WriteJson(sb, value);
            return sb.ToString();
        }

        private static void WriteJson(StringBuilder sb, object value)
        {
            switch (value)
            {
                case null:
                    sb.Append("null");
                    break;
                case bool b:
                    sb.Append(b ? "true" : "false");
                    break;
                case string s:
                    sb.Append('"');
                    foreach (char c in s)
                    {
                        if (c == '"' || c == '\\') sb.Append('\\').Append(c);
                        else if (c < ' ') sb.AppendFormat("\\u{0:x4}", (int)c);
                        else sb.Append(c);
                    }
                    sb.Append('"');
                    break;
                case System.Collections.IDictionary map:
                    sb.Append('{');
                    bool first = true;
                    foreach (System.Collections.DictionaryEntry entry in map)
                    {
                        if (!first) sb.Append(',');
                        first = false;
                        WriteJson(sb, entry.Key.ToString());
                        sb.Append(':');
                        WriteJson(sb, entry.Value);
                    }
                    sb.Append('}');
                    break;
                case System.Collections.IEnumerable list:
                    sb.Append('[');
                    bool firstItem = true;
                    foreach (object item in list)
                    {
                        if (!firstItem) sb.Append(',');
                        firstItem = false;
                        WriteJson(sb, item);
                    }
                    sb.Append(']');
                    break;
                case IFormattable number:
                    sb.Append(number.ToString(null, System.Globalization.CultureInfo.InvariantCulture));
                    break;
                default:
                    WriteJson(sb, value.ToString());
                    break;
            }
        }

        /// <summary>Sends requests for an https host the provider code names to this server instead (WebRequest prefix registry,
        /// the same hook as system.net/webRequestModules in a .config).</summary>
        public void TakeOverHost(string hostPrefix)
        {
            lock (_hosts)
            {
                if (!_hosts.ContainsKey(hostPrefix))
                {
                    WebRequest.RegisterPrefix(hostPrefix, new Redirect(hostPrefix));
                }
                _hosts[hostPrefix] = this;
            }
        }

        private static readonly Dictionary<string, StandInServer> _hosts = new Dictionary<string, StandInServer>();

        private sealed class Redirect : IWebRequestCreate
        {
            private readonly string _prefix;

            public Redirect(string prefix)
            {
                _prefix = prefix;
            }

            public WebRequest Create(Uri uri)
            {
                StandInServer server;
                lock (_hosts)
                {
                    server = _hosts[_prefix];
                }
                return WebRequest.CreateDefault(new Uri(server.BaseUrl + uri.AbsoluteUri.Substring(_prefix.Length)));
            }
        }

        public void Dispose()
        {
            _listener.Close();
        }
    }

    /// <summary>Row data of a stand-in table: column names and rows of values.</summary>
    public class StandInTable
    {
        public StandInTable(string name, string[] columns, params object[][] rows)
        {
            Name = name;
            Columns = columns;
            Rows = new List<object[]>(rows);
        }

        public string Name { get; }
        public string[] Columns { get; }
        public List<object[]> Rows { get; }

        public Dictionary<string, object> Record(object[] row)
        {
            var record = new Dictionary<string, object>();
            for (int i = 0; i < Columns.Length; i++)
            {
                record[Columns[i]] = row[i];
            }
            return record;
        }
    }
}
