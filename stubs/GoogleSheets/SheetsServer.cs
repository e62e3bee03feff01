// Stand-in for the Google Sheets API v4 (GoogleSpreadsheetsDataProvider): spreadsheets with sheets of cell values,
// read by spreadsheets/{id}?fields=sheets.properties.title and spreadsheets/{id}/values/{sheet}.
// Access by API key or by a bearer token from the OAuth stand-in.
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Web;

namespace StandIns
{
    public sealed class SheetsServer : StandInServer
    {
        public SheetsServer(string apiKey, OAuthTokenServer oauth)
        {
            ApiKey = apiKey;
            OAuth = oauth;
        }

        public string ApiKey { get; }
        public OAuthTokenServer OAuth { get; }

        /// <summary>spreadsheet id → sheet title → rows of cell texts.</summary>
        public Dictionary<string, Dictionary<string, List<string[]>>> Spreadsheets { get; } = new Dictionary<string, Dictionary<string, List<string[]>>>();

        protected override void Handle(HttpListenerContext context, string body)
        {
            string bearer = context.Request.Headers["Authorization"];
            bool allowed = context.Request.QueryString["key"] == ApiKey || (bearer != null && OAuth != null && OAuth.Accepts(bearer.Replace("Bearer ", string.Empty)));
            if (!allowed)
            {
                Reply(context, 403, "application/json", Json(new Dictionary<string, object> { { "error", new Dictionary<string, object> { { "code", 403 }, { "message", "The caller does not have permission" } } } }));
                return;
            }
            string[] path = context.Request.Url.AbsolutePath.Trim('/').Split('/').Select(HttpUtility.UrlDecode).ToArray();
            if (path.Length >= 3 && path[0] == "v4" && path[1] == "spreadsheets" && Spreadsheets.TryGetValue(path[2], out var sheets))
            {
                if (path.Length == 3)
                {
                    // The fields parameter is not read, so each sheet always comes back with its
                    // title only. The real API returns the full sheet properties unless a field
                    // mask such as sheets.properties.title narrows them.
                    var list = sheets.Keys.Select(t => new Dictionary<string, object> { { "properties", new Dictionary<string, object> { { "title", t } } } }).ToList();
                    Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "sheets", list } }));
                    return;
                }
                if (path.Length == 5 && path[3] == "values" && sheets.TryGetValue(path[4], out var rows))
                {
                    Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "range", path[4] + "!A1:Z" + rows.Count }, { "majorDimension", "ROWS" }, { "values", rows } }));
                    return;
                }
            }
            Reply(context, 404, "application/json", Json(new Dictionary<string, object> { { "error", new Dictionary<string, object> { { "code", 404 }, { "message", "Requested entity was not found." } } } }));
        }
    }
}
