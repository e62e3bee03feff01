// Stand-in for a web server that hands out JSON documents by URL (JsonDataProvider with a URL through NetworkFileProvider).
// It serves the documents it is given under their paths; other paths get 404.
using System.Collections.Generic;
using System.Net;

namespace StandIns
{
    public sealed class JsonWebServer : StandInServer
    {
        public Dictionary<string, string> Documents { get; } = new Dictionary<string, string>();

        protected override void Handle(HttpListenerContext context, string body)
        {
            if (Documents.TryGetValue(context.Request.Url.AbsolutePath.TrimStart('/'), out string json))
            {
                Reply(context, 200, "application/json", json);
            }
            else
            {
                Reply(context, 404, "text/plain", "Nicht gefunden");
            }
        }
    }
}
