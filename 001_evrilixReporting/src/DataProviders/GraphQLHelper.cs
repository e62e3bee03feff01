/*
 * Sends GraphQL queries over HTTP and reads type information from GraphQL introspection results.
 * SendRequest posts a query built from the given selection text and returns the raw response
 * string. The other methods walk introspection type nodes, whose NON_NULL and LIST wrappers nest
 * the real type under "ofType", to find the named type, whether a list is involved and which node
 * is innermost, and map a few scalar names to .NET types.
 */
using System;

namespace evrilix.Reporting.DataProviders
{
    internal class GraphQLHelper
    {
        internal static string SendRequest(GraphQLDataProvider provider, ILlLogger logger, string data)
        {
            logger.Debug(LogCategory.DataProvider, "SendRequest: {0}", data);
            try
            {
                // The request is obtained from the provider's web client for provider.Url and
                // carries provider.NetworkCredential.
                var request = (System.Net.HttpWebRequest)provider._webClient.GetWebRequest(provider.Url);
                request.Method = "POST";
                request.ContentType = "application/json";
                request.Credentials = provider.NetworkCredential;

                using (var writer = new System.IO.StreamWriter(request.GetRequestStream()))
                {
                    // The selection text is wrapped in braces inside the JSON "query" member, with
                    // only double quotes escaped, so user(id:"1"){name} is sent as
                    // {"query":"{user(id:\"1\"){name}}"}.
                    writer.Write("{\"query\":\"{" + data.Replace("\"", "\\\"") + "}\"}");
                    writer.Flush();
                }

                using (System.Net.WebResponse response = request.GetResponse())
                using (var reader = new System.IO.StreamReader(response.GetResponseStream()))
                {
                    return reader.ReadToEnd();
                }
            }
            catch (Exception ex)
            {
                // A failure is logged with its details and then rethrown unchanged.
                LoggingHelper.LogExceptionDetails(ex, logger);
                throw;
            }
        }

        /// <summary>
        /// Only String, Int and Binary have a mapping; every other name, Float and null included,
        /// yields typeof(object).
        /// </summary>
        public static Type GetDataType(string graphqlDataType)
        {
            switch (graphqlDataType)
            {
                case "String":
                    return typeof(string);
                case "Int":
                    return typeof(int);
                case "Binary":
                    return typeof(byte[]);
            }

            return typeof(object);
        }

        /// <summary>
        /// A null node counts as "String"; an object node is read as a schema field whose "type"
        /// member is unwrapped to its name, while plain JSON values are classified by their JSON
        /// kind.
        /// </summary>
        public static string ExtractFieldType(JsonData fieldData)
        {
            if (fieldData == null)
            {
                return "String";
            }

            if (fieldData.IsObject)
            {
                return ExtractTypeName(fieldData["type"]);
            }

            if (fieldData.IsDouble)
            {
                return "Double";
            }

            if (fieldData.IsInt || fieldData.IsLong)
            {
                return "Integer";
            }

            if (fieldData.IsBoolean)
            {
                return "Boolean";
            }

            return "String";
        }


        /// <summary>
        /// Get the actual type name, since it can be both NON_NULL or LIST or various other wrapper types.
        /// </summary>
        private static string ExtractTypeName(JsonData type)
        {
            // Example: a NON_NULL node wrapping a LIST wrapping a node named String returns
            // "String".
            if (type["kind"].ToString().Equals("NON_NULL", StringComparison.Ordinal)
                || type["kind"].ToString().Equals("LIST", StringComparison.Ordinal))
            {
                return ExtractTypeName(type["ofType"]);
            }

            return type["name"].ToString();
        }

        /// <summary>
        /// NON_NULL is looked through, so [String]! counts as a list while String! and a bare
        /// OBJECT do not.
        /// </summary>
        internal static bool IsList(JsonData type)
        {
            var kind = type["kind"].ToString();

            if (kind == "NON_NULL")
                return IsList(type["ofType"]);

            if (kind == "LIST")
                return true;

            return false;
        }

        /// <summary>
        /// isList records whether a LIST wrapper was passed on the way down, and the result is true
        /// only when the innermost node is an OBJECT: [User!]! gives true, [String] gives false.
        /// </summary>
        internal static bool IsListOfObject(JsonData type, bool isList = false)
        {
            var kind = type["kind"].ToString();

            if (kind == "NON_NULL" || kind == "LIST")
                return IsListOfObject(type["ofType"], kind == "LIST" || isList);

            if (kind == "OBJECT")
                return isList;

            return false;
        }

        /// <summary>
        /// Strips every NON_NULL and LIST wrapper and returns the innermost node itself rather than
        /// its name.
        /// </summary>
        internal static JsonData GetFinalType(JsonData type)
        {
            var kind = type["kind"].ToString();

            if (kind == "NON_NULL" || kind == "LIST")
                return GetFinalType(type["ofType"]);

            return type;
        }

    }
}
