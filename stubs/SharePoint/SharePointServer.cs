// Stand-in for the SharePoint REST API (SharePointDataProvider): _api/lists (Atom XML), _api/lists/getByTitle('x')/fields
// (Atom XML) and _api/lists/getByTitle('x')/items (JSON, odata=verbose), built from the lists it is given.
// A lookup field to another list is served as a relationship field; its value is the "<Title>Id" property of the items.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Security;
using System.Text;
using System.Text.RegularExpressions;

namespace StandIns
{
    public sealed class SharePointServer : StandInServer
    {
        public sealed class Field
        {
            public string Title;
            /// <summary>SharePoint FieldTypeKind (1 Integer, 2 Text, 4 DateTime, 7 Lookup, 8 Boolean, 9 Number …).</summary>
            public int Kind;
            /// <summary>Title of the list a lookup field points to.</summary>
            public string LookupList;
        }

        public sealed class List
        {
            public string Title;
            public Guid Id = Guid.NewGuid();
            public List<Field> Fields = new List<Field>();
            public List<Dictionary<string, object>> Items = new List<Dictionary<string, object>>();
        }

        public List<List> Lists { get; } = new List<List>();

        protected override void Handle(HttpListenerContext context, string body)
        {
            string path = Uri.UnescapeDataString(context.Request.Url.AbsolutePath);
            int api = path.IndexOf("/_api/", StringComparison.Ordinal);
            string request = api < 0 ? string.Empty : path.Substring(api + 6);
            if (request == "lists")
            {
                Reply(context, 200, "application/atom+xml", Feed(Lists.Select(l => Properties(("Id", l.Id.ToString()), ("Title", l.Title), ("Hidden", "false"), ("EnableAttachments", "true")))));
                return;
            }
            Match m = Regex.Match(request, @"^lists/getByTitle\('((?:[^']|'')*)'\)/(fields|items)$");
            List list = m.Success ? Lists.FirstOrDefault(l => l.Title == m.Groups[1].Value.Replace("''", "'")) : null;
            if (list == null)
            {
                Reply(context, 404, "application/json", Json(new Dictionary<string, object> { { "error", new Dictionary<string, object> { { "code", "-1, System.ArgumentException" }, { "message", "List does not exist." } } } }));
                return;
            }
            if (m.Groups[2].Value == "fields")
            {
                var fields = new[] { new Field { Title = "ID", Kind = 5 } }.Concat(list.Fields).Select(f =>
                {
                    List lookup = f.LookupList == null ? null : Lists.First(l => l.Title == f.LookupList);
                    // TypeAsString is Text for every field that is neither a lookup nor ID,
                    // whatever its Kind, whereas SharePoint reports the matching type name such as
                    // DateTime or Boolean.
                    var p = new List<(string, string)>
                    {
                        ("Title", f.Title), ("EntityPropertyName", f.Title), ("StaticName", f.Title), ("FieldTypeKind", f.Kind.ToString()),
                        ("TypeAsString", f.LookupList != null ? "Lookup" : f.Kind == 5 ? "Counter" : "Text"),
                        ("Hidden", "false"), ("ReadOnlyField", f.Title == "ID" ? "true" : "false"),
                    };
                    if (lookup != null)
                    {
                        p.Add(("LookupList", "{" + lookup.Id + "}"));
                        p.Add(("LookupField", "Title"));
                        p.Add(("IsRelationship", "true"));
                    }
                    return Properties(p.ToArray());
                });
                Reply(context, 200, "application/atom+xml", Feed(fields));
                return;
            }
            // All items are sent in one response: query options such as $select, $filter or $top
            // are ignored and no __next link is given, whereas SharePoint applies them and pages
            // item results.
            Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "d", new Dictionary<string, object> { { "results", list.Items } } } }));
        }

        private static string Properties(params (string Name, string Value)[] properties)
        {
            var sb = new StringBuilder("<entry><content type=\"application/xml\"><m:properties>");
            foreach (var p in properties)
            {
                sb.Append("<d:" + p.Name + ">" + SecurityElement.Escape(p.Value) + "</d:" + p.Name + ">");
            }
            return sb.Append("</m:properties></content></entry>").ToString();
        }

        private static string Feed(IEnumerable<string> entries)
        {
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?><feed xmlns=\"http://www.w3.org/2005/Atom\" xmlns:d=\"http://schemas.microsoft.com/ado/2007/08/dataservices\" " +
                "xmlns:m=\"http://schemas.microsoft.com/ado/2007/08/dataservices/metadata\">" + string.Concat(entries) + "</feed>";
        }
    }
}
