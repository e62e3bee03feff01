using System;
using System.Net;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>A WebClient whose requests time out after a given number of seconds.</summary>
    public class TimeoutWebClient : WebClient
    {
        /// <summary>Timeout in seconds; 0 keeps the default of the request.</summary>
        public int Timeout { get; set; }

        public TimeoutWebClient() : this(0)
        {
        }

        public TimeoutWebClient(int timeoutSeconds)
        {
            Timeout = timeoutSeconds;
        }

        protected override WebRequest GetWebRequest(Uri address)
        {
            WebRequest request = base.GetWebRequest(address);
            if (request != null && Timeout > 0)
            {
                request.Timeout = Timeout * 1000;
            }
            if (request is HttpWebRequest httpRequest)
            {
                httpRequest.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
            }
            return request;
        }

        /// <summary>Allows TLS 1.1/1.2 in addition to the protocols the process has enabled.</summary>
        public static void TryEnableModernTlsSupport()
        {
            try
            {
                ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            }
            catch (NotSupportedException)
            {
                // the runtime does not know these protocols; keep its defaults
            }
        }
    }
}
