// Stand-in for the Baidu services (OAuth sign-in and tokens, passport user, PCS quota and file methods), answering on 127.0.0.1 from a folder on disk.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace CloudServers
{
    /// <summary>
    /// One listener for every Baidu host: /oauth/2.0/*, /rest/2.0/passport/*, /rest/2.0/pcs/{file,quota}.
    /// The PCS path "/a/b" is the file ROOT/a/b; access tokens are the ones this service handed out.
    /// </summary>
    public class BaiduService : IDisposable
    {
        private const int c_expiresIn = 2592000;

        private readonly HttpListener m_listener = new HttpListener();
        private readonly Thread m_thread;
        private readonly object m_lock = new object();
        private readonly Dictionary<string, string> m_codes = new Dictionary<string, string>();
        private readonly HashSet<string> m_accessTokens = new HashSet<string>();
        private readonly HashSet<string> m_refreshTokens = new HashSet<string>();
        private readonly Dictionary<string, Dictionary<string, JObject>> m_cursors = new Dictionary<string, Dictionary<string, JObject>>();
        private readonly Dictionary<string, long> m_ids = new Dictionary<string, long>();

        /// <summary>Serves the folder on http://127.0.0.1:PORT/ (a free port when port is 0).</summary>
        public BaiduService(string root, int port = 0)
        {
            Root = Path.GetFullPath(root).TrimEnd(Path.DirectorySeparatorChar);
            Directory.CreateDirectory(Root);
            Quota = 2L << 40;
            UserName = "localuser";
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

        /// <summary>Bytes the account may hold.</summary>
        public long Quota { get; set; }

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

        private class Reply
        {
            public int Status;
            public string ContentType;
            public byte[] Body;
            public string Location;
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
                lock (m_lock)
                {
                    reply = Dispatch(request.Url.AbsolutePath.TrimEnd('/'), p, request.Headers["Authorization"], request.ContentType, body);
                }
            }
            catch (Exception e)
            {
                reply = Json(500, new JObject { { "error_code", 31000 }, { "error_msg", e.Message } });
            }
            try
            {
                HttpListenerResponse response = context.Response;
                response.StatusCode = reply.Status;
                response.ContentType = reply.ContentType;
                if (reply.Location != null)
                    response.RedirectLocation = reply.Location;
                response.ContentLength64 = reply.Body.Length;
                response.OutputStream.Write(reply.Body, 0, reply.Body.Length);
                response.Close();
            }
            catch (Exception)
            {
                // the client went away
            }
        }

        private Reply Dispatch(string path, NameValueCollection p, string authorization, string contentType, byte[] body)
        {
            switch (path)
            {
                case "/oauth/2.0/authorize":
                    return Authorize(p);
                case "/oauth/2.0/token":
                    return Token(p, authorization);
            }
            string token = p["access_token"];
            if (token == null && authorization != null && authorization.StartsWith("Bearer "))
                token = authorization.Substring(7);
            if (token == null || !m_accessTokens.Contains(token))
                return Error(401, 110, "Access token invalid or no longer valid");
            switch (path)
            {
                case "/rest/2.0/passport/users/getLoggedInUser":
                    return Json(200, new JObject { { "uid", 1 }, { "uname", UserName }, { "portrait", string.Empty } });
                case "/rest/2.0/pcs/quota":
                    long used = Directory.GetFiles(Root, "*", SearchOption.AllDirectories).Sum(f => new FileInfo(f).Length);
                    return Json(200, new JObject { { "quota", Quota }, { "used", used }, { "request_id", NewRequestId() } });
                case "/rest/2.0/pcs/file":
                    return FileMethod(p, contentType, body);
            }
            return Error(404, 3, "Unsupported openapi method");
        }

        #region OAuth

        private Reply Authorize(NameValueCollection p)
        {
            string redirect = p["redirect_uri"];
            if (string.IsNullOrEmpty(p["client_id"]) || p["response_type"] != "code" || string.IsNullOrEmpty(redirect))
                return Json(400, new JObject { { "error", "invalid_request" }, { "error_description", "client_id, response_type=code and redirect_uri are needed" } });
            string code = NewToken();
            m_codes[code] = redirect;
            return new Reply { Status = 302, ContentType = "text/html", Body = new byte[0], Location = redirect + (redirect.Contains("?") ? "&" : "?") + "code=" + code };
        }

        private Reply Token(NameValueCollection p, string authorization)
        {
            string clientId = p["client_id"];
            if (authorization != null && authorization.StartsWith("Basic "))
                clientId = Encoding.UTF8.GetString(Convert.FromBase64String(authorization.Substring(6))).Split(':')[0];
            if (string.IsNullOrEmpty(clientId))
                return Json(401, new JObject { { "error", "invalid_client" }, { "error_description", "unknown client id" } });

            string redirect;
            switch (p["grant_type"])
            {
                case "authorization_code":
                    if (p["code"] == null || !m_codes.TryGetValue(p["code"], out redirect) || redirect != p["redirect_uri"])
                        break;
                    m_codes.Remove(p["code"]);
                    return Grant("basic netdisk");
                case "refresh_token":
                    if (p["refresh_token"] == null || !m_refreshTokens.Remove(p["refresh_token"]))
                        break;
                    return Grant(p["scope"] ?? "basic netdisk");
                default:
                    return Json(400, new JObject { { "error", "unsupported_grant_type" }, { "error_description", "unknown grant_type" } });
            }
            return Json(400, new JObject { { "error", "invalid_grant" }, { "error_description", "code or refresh token unknown or used" } });
        }

        private Reply Grant(string scope)
        {
            string access = NewToken();
            string refresh = NewToken();
            m_accessTokens.Add(access);
            m_refreshTokens.Add(refresh);
            return Json(200, new JObject { { "access_token", access }, { "refresh_token", refresh }, { "expires_in", c_expiresIn }, { "scope", scope } });
        }

        #endregion

        #region PCS file methods

        private Reply FileMethod(NameValueCollection p, string contentType, byte[] body)
        {
            string path = p["path"] == null ? null : Normalize(p["path"]);
            switch (p["method"])
            {
                case "mkdir":
                    if (Exists(path))
                        return Error(400, 31061, "file already exists");
                    Directory.CreateDirectory(Map(path));
                    return Json(200, Entry(path, "fs_id", "path", "ctime", "mtime"));
                case "list":
                    if (!Directory.Exists(Map(path)))
                        return Error(404, 31066, "file does not exist");
                    JArray list = new JArray();
                    foreach (string child in Directory.GetFileSystemEntries(Map(path)).OrderBy(c => c, StringComparer.Ordinal))
                        list.Add(Entry(ToPcs(child), "fs_id", "path", "ctime", "mtime", "md5", "size", "isdir"));
                    return Json(200, new JObject { { "list", list } });
                case "meta":
                    JArray metas = new JArray();
                    foreach (string item in Paths(path, p, body, "path"))
                    {
                        if (!Exists(item))
                            return Error(404, 31066, "file does not exist");
                        JObject meta = Entry(item, "fs_id", "path", "ctime", "mtime", "size", "isdir");
                        meta["block_list"] = Directory.Exists(Map(item)) ? "[]" : "[\"" + Md5(Map(item)) + "\"]";
                        meta["ifhassubdir"] = Directory.Exists(Map(item)) && Directory.GetDirectories(Map(item)).Length > 0 ? 1 : 0;
                        metas.Add(meta);
                    }
                    return Json(200, new JObject { { "list", metas } });
                case "diff":
                    return Diff(p["cursor"]);
                case "delete":
                    foreach (string item in Paths(path, p, body, "path"))
                    {
                        if (!Exists(item))
                            return Error(404, 31066, "file does not exist");
                        if (Directory.Exists(Map(item)))
                            Directory.Delete(Map(item), true);
                        else
                            File.Delete(Map(item));
                    }
                    return Json(200, new JObject());
                case "upload":
                    byte[] data = FilePart(contentType, body);
                    if (data == null || path == null)
                        return Error(400, 31023, "param error");
                    if (Exists(path) && p["ondup"] == "newcopy")
                        path = Path.ChangeExtension(path, null) + "_" + DateTime.Now.ToString("yyyyMMddHHmmss") + Path.GetExtension(path);
                    Directory.CreateDirectory(Path.GetDirectoryName(Map(path)));
                    File.WriteAllBytes(Map(path), data);
                    return Json(200, Entry(path, "path", "size", "ctime", "mtime", "md5", "fs_id"));
                case "download":
                    if (path == null || !File.Exists(Map(path)))
                        return Error(404, 31066, "file does not exist");
                    return new Reply { Status = 200, ContentType = "application/octet-stream", Body = File.ReadAllBytes(Map(path)) };
                case "move":
                case "copy":
                    return MoveOrCopy(p["method"] == "move", p, body);
            }
            return Error(400, 31023, "param error");
        }

        private Reply MoveOrCopy(bool move, NameValueCollection p, byte[] body)
        {
            List<KeyValuePair<string, string>> pairs = new List<KeyValuePair<string, string>>();
            if (p["from"] != null && p["to"] != null)
                pairs.Add(new KeyValuePair<string, string>(Normalize(p["from"]), Normalize(p["to"])));
            else
                foreach (JToken item in ParamList(p, body))
                    pairs.Add(new KeyValuePair<string, string>(Normalize((string)item["from"]), Normalize((string)item["to"])));

            JArray done = new JArray();
            foreach (KeyValuePair<string, string> pair in pairs)
            {
                if (!Exists(pair.Key))
                    return Error(404, 31066, "file does not exist");
                if (Exists(pair.Value))
                    return Error(400, 31061, "file already exists");
                string from = Map(pair.Key), to = Map(pair.Value);
                Directory.CreateDirectory(Path.GetDirectoryName(to));
                if (Directory.Exists(from))
                {
                    if (move)
                        Directory.Move(from, to);
                    else
                        CopyDirectory(from, to);
                }
                else if (move)
                    File.Move(from, to);
                else
                    File.Copy(from, to);
                done.Add(new JObject { { "from", pair.Key }, { "to", pair.Value } });
            }
            return Json(200, new JObject { { "extra", new JObject { { "list", done } } } });
        }

        /// <summary>
        /// Changes since the cursor's snapshot of the tree (everything, with reset, for "null" or an unknown cursor).
        /// A deleted entry carries the deletion time as its mtime.
        /// </summary>
        private Reply Diff(string cursor)
        {
            Dictionary<string, JObject> now = new Dictionary<string, JObject>();
            foreach (string entry in Directory.GetFileSystemEntries(Root, "*", SearchOption.AllDirectories))
            {
                string path = ToPcs(entry);
                now[path] = Entry(path, "fs_id", "path", "size", "isdir", "mtime", "ctime", "md5");
            }
            string next = NewToken();
            m_cursors[next] = now;

            Dictionary<string, JObject> before = null;
            bool reset = cursor == null || !m_cursors.TryGetValue(cursor, out before);
            if (reset)
                before = new Dictionary<string, JObject>();

            JArray entries = new JArray();
            foreach (KeyValuePair<string, JObject> item in now.OrderBy(i => i.Key, StringComparer.Ordinal))
            {
                JObject old;
                if (!before.TryGetValue(item.Key, out old) || !JToken.DeepEquals(old, item.Value))
                    entries.Add(With(item.Value, 0, null));
            }
            long deleted = Unix(DateTime.UtcNow);
            foreach (KeyValuePair<string, JObject> item in before.Where(i => !now.ContainsKey(i.Key)).OrderByDescending(i => i.Key, StringComparer.Ordinal))
                entries.Add(With(item.Value, 1, deleted));

            return Json(200, new JObject { { "entries", entries }, { "has_more", false }, { "reset", reset }, { "cursor", next } });
        }

        private static JObject With(JObject entry, int isDelete, long? mtime)
        {
            JObject copy = (JObject)entry.DeepClone();
            copy["isdelete"] = isDelete;
            if (mtime.HasValue)
                copy["mtime"] = mtime.Value;
            return copy;
        }

        private JObject Entry(string path, params string[] fields)
        {
            string full = Map(path);
            bool isDir = Directory.Exists(full);
            FileSystemInfo info = isDir ? (FileSystemInfo)new DirectoryInfo(full) : new FileInfo(full);
            JObject entry = new JObject();
            foreach (string field in fields)
            {
                switch (field)
                {
                    case "fs_id": entry[field] = Id(path); break;
                    case "path": entry[field] = path; break;
                    case "ctime": entry[field] = Unix(info.CreationTimeUtc); break;
                    case "mtime": entry[field] = Unix(info.LastWriteTimeUtc); break;
                    case "md5": entry[field] = isDir ? string.Empty : Md5(full); break;
                    case "size": entry[field] = isDir ? 0 : ((FileInfo)info).Length; break;
                    case "isdir": entry[field] = isDir ? 1 : 0; break;
                }
            }
            return entry;
        }

        /// <summary>The path given, else the "path" of each item of the JSON "param" list (query or body).</summary>
        private IEnumerable<string> Paths(string path, NameValueCollection p, byte[] body, string name)
        {
            if (path != null)
                return new[] { path };
            return ParamList(p, body).Select(item => Normalize((string)item[name])).ToList();
        }

        private static IEnumerable<JToken> ParamList(NameValueCollection p, byte[] body)
        {
            string param = p["param"] ?? Encoding.UTF8.GetString(body);
            JArray list = string.IsNullOrEmpty(param) ? null : JObject.Parse(param)["list"] as JArray;
            if (list == null)
                throw new ArgumentException("param error");
            return list;
        }

        private static byte[] FilePart(string contentType, byte[] body)
        {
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
                    return body.Skip(headerEnd + 4).Take(end - headerEnd - 4).ToArray();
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

        private static void CopyDirectory(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (string file in Directory.GetFiles(from))
                File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
            foreach (string dir in Directory.GetDirectories(from))
                CopyDirectory(dir, Path.Combine(to, Path.GetFileName(dir)));
        }

        #endregion

        #region helpers

        private static string Normalize(string path)
        {
            return "/" + path.Trim('/');
        }

        private bool Exists(string path)
        {
            return path != null && (File.Exists(Map(path)) || Directory.Exists(Map(path)));
        }

        private string Map(string path)
        {
            string full = Path.GetFullPath(Path.Combine(Root, path.TrimStart('/').Replace('/', Path.DirectorySeparatorChar)));
            if (full != Root && !full.StartsWith(Root + Path.DirectorySeparatorChar))
                throw new ArgumentException("path outside the served folder");
            return full;
        }

        private string ToPcs(string full)
        {
            return "/" + full.Substring(Root.Length).TrimStart(Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar, '/');
        }

        private long Id(string path)
        {
            long id;
            if (!m_ids.TryGetValue(path, out id))
                m_ids[path] = id = m_ids.Count + 1;
            return id;
        }

        private static long Unix(DateTime utc)
        {
            return (long)(utc - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds;
        }

        private static string Md5(string file)
        {
            using (MD5 md5 = MD5.Create())
                return string.Concat(md5.ComputeHash(File.ReadAllBytes(file)).Select(b => b.ToString("x2")));
        }

        private static string NewToken()
        {
            return Guid.NewGuid().ToString("N");
        }

        private static string NewRequestId()
        {
            return DateTime.UtcNow.Ticks.ToString();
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

        private static Reply Error(int status, int code, string message)
        {
            return Json(status, new JObject { { "error_code", code }, { "error_msg", message }, { "request_id", NewRequestId() } });
        }

        private static Reply Json(int status, JObject body)
        {
            if (status == 200 && body["request_id"] == null)
                body["request_id"] = NewRequestId();
            return new Reply { Status = status, ContentType = "application/json; charset=utf-8", Body = Encoding.UTF8.GetBytes(body.ToString(Formatting.None)) };
        }

        #endregion
    }
}
