// Stand-in base of the local cloud services: one HTTP listener on 127.0.0.1, the OAuth 2 sign-in (an authorize URL that
// redirects back with a code, the code and refresh-token grants) and the folder on disk the service serves.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace CloudServers
{
    /// <summary>A service answering on http://127.0.0.1:PORT/ from a folder; access tokens are the ones it handed out.</summary>
    public abstract class CloudService : IDisposable
    {
        /// <summary>
        /// Every grant reports 30 days here, for both services, while Live issues its access tokens
        /// for one hour. The value is only reported: a token kept in m_accessTokens stays valid
        /// until the service is disposed.
        /// </summary>
        private const int c_expiresIn = 2592000;

        private readonly HttpListener m_listener = new HttpListener();
        private readonly Thread m_thread;
        private readonly object m_lock = new object();
        private readonly string m_authorizePath;
        private readonly string m_tokenPath;
        private readonly string m_scope;
        private readonly Dictionary<string, string> m_codes = new Dictionary<string, string>();
        private readonly HashSet<string> m_accessTokens = new HashSet<string>();
        private readonly HashSet<string> m_refreshTokens = new HashSet<string>();

        /// <summary>Serves the folder (a free port when port is 0); the OAuth endpoints are at the two paths given.</summary>
        protected CloudService(string root, int port, string authorizePath, string tokenPath, string scope)
        {
            Root = Path.GetFullPath(root).TrimEnd(Path.DirectorySeparatorChar);
            Directory.CreateDirectory(Root);
            UserName = "localuser";
            m_authorizePath = authorizePath;
            m_tokenPath = tokenPath;
            m_scope = scope;
            if (port == 0)
            {
                TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            BaseUrl = "http://127.0.0.1:" + port + "/";
            m_listener.Prefixes.Add(BaseUrl);
            m_listener.Start();
            m_thread = new Thread(Serve) { IsBackground = true };
            m_thread.Start();
        }

        public string Root { get; private set; }

        public string BaseUrl { get; private set; }

        public string UserName { get; set; }

        /// <summary>A refresh token as a user's earlier sign-in would have left it.</summary>
        public string IssueRefreshToken()
        {
            lock (m_lock)
            {
                string token = NewToken();
                m_refreshTokens.Add(token);
                return token;
            }
        }

        public void Dispose()
        {
            m_listener.Stop();
            m_listener.Close();
        }

        /// <summary>Answers a request for the service's own paths (the OAuth ones are answered before).</summary>
        protected abstract Reply Dispatch(HttpListenerRequest request, string path, NameValueCollection p, byte[] body);

        /// <summary>The service's answer to a request that failed on its side.</summary>
        protected abstract Reply Failure(Exception e);

        private void Serve()
        {
            while (true)
            {
                HttpListenerContext context;
                try
                {
                    context = m_listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                ThreadPool.QueueUserWorkItem(_ => Handle(context));
            }
        }

        protected class Reply
        {
            public int Status;
            public string ContentType;
            public byte[] Body;
            public string Location;
            public string ContentRange;
        }

        private void Handle(HttpListenerContext context)
        {
            HttpListenerRequest request = context.Request;
            Reply reply;
            try
            {
                byte[] body;
                using (MemoryStream buffer = new MemoryStream())
                {
                    request.InputStream.CopyTo(buffer);
                    body = buffer.ToArray();
                }
                NameValueCollection p = ParseForm(request.Url.Query.TrimStart('?'));
                if ((request.ContentType ?? string.Empty).StartsWith("application/x-www-form-urlencoded"))
                    p.Add(ParseForm(Encoding.UTF8.GetString(body)));
                string path = request.Url.AbsolutePath.TrimEnd('/');
                lock (m_lock)
                {
                    if (path == m_authorizePath)
                        reply = Authorize(p);
                    else if (path == m_tokenPath)
                        reply = Token(p, request.Headers["Authorization"]);
                    else
                        reply = Dispatch(request, path, p, body);
                }
            }
            catch (Exception e)
            {
                reply = Failure(e);
            }
            try
            {
                HttpListenerResponse response = context.Response;
                response.StatusCode = reply.Status;
                response.ContentType = reply.ContentType;
                if (reply.Location != null)
                    response.RedirectLocation = reply.Location;
                if (reply.ContentRange != null)
                    response.AddHeader("Content-Range", reply.ContentRange);
                response.ContentLength64 = reply.Body.Length;
                response.OutputStream.Write(reply.Body, 0, reply.Body.Length);
                response.Close();
            }
            catch (Exception)
            {
                // the client went away
            }
        }

        /// <summary>True when the request carries an access token this service handed out (query or Bearer header).</summary>
        protected bool HasAccessToken(HttpListenerRequest request, NameValueCollection p)
        {
            string token = p["access_token"];
            string authorization = request.Headers["Authorization"];
            if (token == null && authorization != null && authorization.StartsWith("Bearer "))
                token = authorization.Substring(7);
            return token != null && m_accessTokens.Contains(token);
        }

        #region OAuth

        private Reply Authorize(NameValueCollection p)
        {
            string redirect = p["redirect_uri"];
            if (string.IsNullOrEmpty(p["client_id"]) || p["response_type"] != "code" || string.IsNullOrEmpty(redirect))
                return JsonReply(400, new JObject { { "error", "invalid_request" }, { "error_description", "client_id, response_type=code and redirect_uri are needed" } });
            string code = NewToken();
            m_codes[code] = redirect;
            // The redirect comes at once with a code. No sign-in or consent page is shown, and
            // neither the client id nor the redirect URI is checked against any registration,
            // unlike the real services.
            return new Reply { Status = 302, ContentType = "text/html", Body = new byte[0], Location = redirect + (redirect.Contains("?") ? "&" : "?") + "code=" + code };
        }

        private Reply Token(NameValueCollection p, string authorization)
        {
            string clientId = p["client_id"];
            if (authorization != null && authorization.StartsWith("Basic "))
                clientId = Encoding.UTF8.GetString(Convert.FromBase64String(authorization.Substring(6))).Split(':')[0];
            // Any non-empty client id is taken and client_secret is never read, whereas the real
            // token endpoints reject unknown clients and wrong secrets.
            if (string.IsNullOrEmpty(clientId))
                return JsonReply(401, new JObject { { "error", "invalid_client" }, { "error_description", "unknown client id" } });

            string redirect;
            switch (p["grant_type"])
            {
                case "authorization_code":
                    if (p["code"] == null || !m_codes.TryGetValue(p["code"], out redirect) || redirect != p["redirect_uri"])
                        break;
                    m_codes.Remove(p["code"]);
                    return Grant(m_scope);
                case "refresh_token":
                    if (p["refresh_token"] == null || !m_refreshTokens.Remove(p["refresh_token"]))
                        break;
                    return Grant(p["scope"] ?? m_scope);
                default:
                    return JsonReply(400, new JObject { { "error", "unsupported_grant_type" }, { "error_description", "unknown grant_type" } });
            }
            return JsonReply(400, new JObject { { "error", "invalid_grant" }, { "error_description", "code or refresh token unknown or used" } });
        }

        private Reply Grant(string scope)
        {
            string access = NewToken();
            string refresh = NewToken();
            m_accessTokens.Add(access);
            m_refreshTokens.Add(refresh);
            return JsonReply(200, new JObject { { "access_token", access }, { "refresh_token", refresh }, { "expires_in", c_expiresIn }, { "scope", scope }, { "token_type", "bearer" } });
        }

        #endregion

        #region helpers

        /// <summary>The file or folder of the served path "/a/b".</summary>
        protected string Map(string path)
        {
            string full = Path.GetFullPath(Path.Combine(Root, path.TrimStart('/').Replace('/', Path.DirectorySeparatorChar)));
            if (full != Root && !full.StartsWith(Root + Path.DirectorySeparatorChar))
                throw new ArgumentException("path outside the served folder");
            return full;
        }

        /// <summary>True when the served path "/a/b" is a file or folder on disk.</summary>
        protected bool Exists(string path)
        {
            return path != null && (File.Exists(Map(path)) || Directory.Exists(Map(path)));
        }

        /// <summary>The served path "/a/b" of a file or folder under the root.</summary>
        protected string ToServed(string full)
        {
            return "/" + full.Substring(Root.Length).TrimStart(Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar, '/');
        }

        protected static string NewToken()
        {
            return Guid.NewGuid().ToString("N");
        }

        private static NameValueCollection ParseForm(string text)
        {
            NameValueCollection form = new NameValueCollection();
            foreach (string pair in text.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] kv = pair.Split(new[] { '=' }, 2);
                form.Add(Uri.UnescapeDataString(kv[0].Replace('+', ' ')), kv.Length > 1 ? Uri.UnescapeDataString(kv[1].Replace('+', ' ')) : string.Empty);
            }
            return form;
        }

        /// <summary>The part named "file" of a multipart/form-data body, with the file name it carries; null when there is none.</summary>
        protected static byte[] FilePart(string contentType, byte[] body, out string fileName)
        {
            fileName = null;
            int at = (contentType ?? string.Empty).IndexOf("boundary=", StringComparison.Ordinal);
            if (at < 0)
                return null;
            string boundary = contentType.Substring(at + 9).Split(';')[0].Trim('"');
            byte[] delimiter = Encoding.ASCII.GetBytes("\r\n--" + boundary);
            int pos = IndexOf(body, Encoding.ASCII.GetBytes("--" + boundary), 0);
            while (pos >= 0)
            {
                int start = pos + boundary.Length + 4;
                int headerEnd = IndexOf(body, Encoding.ASCII.GetBytes("\r\n\r\n"), start);
                if (headerEnd < 0)
                    return null;
                string headers = Encoding.UTF8.GetString(body, start, headerEnd - start);
                int end = IndexOf(body, delimiter, headerEnd + 4);
                if (end < 0)
                    return null;
                if (headers.Contains("name=\"file\""))
                {
                    int name = headers.IndexOf("filename=\"", StringComparison.Ordinal);
                    if (name >= 0)
                        fileName = headers.Substring(name + 10, headers.IndexOf('"', name + 10) - name - 10);
                    return body.Skip(headerEnd + 4).Take(end - headerEnd - 4).ToArray();
                }
                pos = end + 2;
            }
            return null;
        }

        private static int IndexOf(byte[] data, byte[] pattern, int start)
        {
            for (int i = start; i <= data.Length - pattern.Length; i++)
            {
                int j = 0;
                while (j < pattern.Length && data[i + j] == pattern[j])
                    j++;
                if (j == pattern.Length)
                    return i;
            }
            return -1;
        }

        protected static Reply JsonReply(int status, JObject body)
        {
            return new Reply { Status = status, ContentType = "application/json; charset=utf-8", Body = Encoding.UTF8.GetBytes(body.ToString(Formatting.None)) };
        }

        #endregion
    }
}
