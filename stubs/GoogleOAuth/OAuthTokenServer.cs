// Stand-in for Google's OAuth token endpoint (o/oauth2/token): a plain sign-in that trades the refresh token of the
// registered client for a fresh access token, which the Google API stand-ins then accept.
using System;
using System.Collections.Generic;
using System.Net;
using System.Web;

namespace StandIns
{
    public sealed class OAuthTokenServer : StandInServer
    {
        public OAuthTokenServer(string clientId, string clientSecret, string refreshToken)
        {
            ClientId = clientId;
            ClientSecret = clientSecret;
            RefreshToken = refreshToken;
        }

        public string ClientId { get; }
        public string ClientSecret { get; }
        public string RefreshToken { get; }

        /// <summary>Access tokens handed out so far.</summary>
        public HashSet<string> IssuedTokens { get; } = new HashSet<string>();

        protected override void Handle(HttpListenerContext context, string body)
        {
            var form = HttpUtility.ParseQueryString(body ?? string.Empty);
            if (context.Request.Url.AbsolutePath != "/o/oauth2/token" || form["grant_type"] != "refresh_token"
                || form["client_id"] != ClientId || form["client_secret"] != ClientSecret || form["refresh_token"] != RefreshToken)
            {
                Reply(context, 400, "application/json", Json(new Dictionary<string, object> { { "error", "invalid_grant" } }));
                return;
            }
            string token = "ya29." + Guid.NewGuid().ToString("N");
            lock (IssuedTokens)
            {
                IssuedTokens.Add(token);
            }
            Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "access_token", token }, { "expires_in", 3599 }, { "token_type", "Bearer" } }));
        }

        public bool Accepts(string token)
        {
            lock (IssuedTokens)
            {
                return token != null && IssuedTokens.Contains(token);
            }
        }
    }
}
