/*
 * Exchanges an OAuth refresh token for an access token by posting a form-encoded request and
 * reading the access_token field of the JSON reply. GetPostResult sends the raw POST and returns
 * the response body as text, and GetAuthToken builds the form around it.
 * GetLlExceptionForWebException turns a failed web request into a ListLabelException.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class GoogleDataProviderHelper
    {
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static string GetAuthToken(string refreshToken, string clientID, string clientSecret)
        {
            string url = "https://accounts.google.com/o/oauth2/token";
            // Each value is trimmed before it is joined into the form body, so a null argument
            // throws here.
            string data = "grant_type=refresh_token&client_id=" + clientID.Trim() + "&client_secret=" + clientSecret.Trim() + "&refresh_token=" + refreshToken.Trim();
            string result = GetPostResult(url, data, "application/x-www-form-urlencoded");
            var request = JsonMapper.ToObject(result);

            return request["access_token"].ToString();
        }

        internal static string GetPostResult(string url, string data, string contentType)
        {
            HttpWebRequest webRequest = (HttpWebRequest)HttpWebRequest.Create(new Uri(url));
            webRequest.Method = "POST";
            webRequest.ContentType = contentType;

            Byte[] byteArray = new ASCIIEncoding().GetBytes(data);
            // ContentLength must match the bytes written, so it comes from the encoded array, not
            // the string length.
            webRequest.ContentLength = byteArray.Length;

            using (Stream reqStream = webRequest.GetRequestStream())
            {
                reqStream.Write(byteArray, 0, byteArray.Length);
            }
            // GetResponse throws WebException for error statuses, which callers can pass to
            // GetLlExceptionForWebException.
            using (var reader = new StreamReader(((HttpWebResponse)webRequest.GetResponse()).GetResponseStream()))
            {
                return reader.ReadToEnd();
            }
        }

        /// <summary>
        /// Translates the web exception to a more readable list&amp;label exception.
        /// This should only be used for HTTP-based requests and datasources, handling only WebException.
        /// </summary>
        internal static ListLabelException GetLlExceptionForWebException(WebException exception, bool handleJson)
        {
            // Without a response, such as when the connection fails, the exception message stands
            // in for the body.
            string resultText = exception.Response != null ? new StreamReader(exception.Response.GetResponseStream()).ReadToEnd() : exception.Message;

            if (handleJson && exception.Response != null)
            {
                // Expects a body shaped like {"error":{"message":...}}.
                var resultJson = JsonMapper.ToObject(resultText);
                return new ListLabelException(resultJson["error"]["message"].ToString(), exception);
            }

            // The original exception stays attached as the inner exception.
            return new ListLabelException("Error during web request, see inner exception for details.", exception);
        }
    }
}
