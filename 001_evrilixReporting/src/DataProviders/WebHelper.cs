using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;

namespace evrilix.Reporting.DataProviders
{
    internal static class WebHelper
    {
        /// <summary>Sends a GET request and returns a reader over the response body.</summary>
        public static StreamReader DoWebRequest(string url, int timeoutSeconds, string username, string password, string domain, NameValueCollection headers)
        {
            TimeoutWebClient.TryEnableModernTlsSupport();
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "GET";
            if (timeoutSeconds > 0)
            {
                request.Timeout = timeoutSeconds * 1000;
            }
            if (!string.IsNullOrEmpty(username))
            {
                request.Credentials = new NetworkCredential(username, password, domain);
            }
            if (headers != null)
            {
                request.Headers.Add(headers);
            }
            var response = (HttpWebResponse)request.GetResponse();
            return new StreamReader(response.GetResponseStream(), Encoding.UTF8);
        }
    }

    /// <summary>Extensions for XmlReaderSettings.</summary>
    internal static class XmlReaderSettingsExtensions
    {
        /// <summary>Sets the settings used to read documents of data sources: no DTD processing, no external resolver.</summary>
        public static XmlReaderSettings SetToDefaultXmlReaderSettings(this XmlReaderSettings settings)
        {
            settings.DtdProcessing = DtdProcessing.Ignore;
            settings.XmlResolver = null;
            return settings;
        }
    }

    /// <summary>Reads the content of a local file or of an http(s) URL.</summary>
    public class NetworkFileProvider
    {
        /// <summary>Timeout in seconds for URLs.</summary>
        public int ConnectionTimeout { get; set; } = 10;

        /// <summary>Credentials sent with URL requests.</summary>
        public ICredentials Credentials { get; set; }

        public string ReadAsString(string filePathOrUrl)
        {
            if (filePathOrUrl.StartsWith("http://", System.StringComparison.OrdinalIgnoreCase) || filePathOrUrl.StartsWith("https://", System.StringComparison.OrdinalIgnoreCase))
            {
                TimeoutWebClient.TryEnableModernTlsSupport();
                using (var client = new TimeoutWebClient(ConnectionTimeout) { Encoding = Encoding.UTF8, Credentials = Credentials })
                {
                    return client.DownloadString(filePathOrUrl);
                }
            }
            return File.ReadAllText(filePathOrUrl);
        }
    }
}
