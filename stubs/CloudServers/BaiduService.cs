// Stand-in for the Baidu services (OAuth sign-in and tokens, passport user, PCS quota and file methods), answering on 127.0.0.1 from a folder on disk.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using Newtonsoft.Json.Linq;

namespace CloudServers
{
    /// <summary>
    /// One listener for every Baidu host: /oauth/2.0/*, /rest/2.0/passport/*, /rest/2.0/pcs/{file,quota}.
    /// The PCS path "/a/b" is the file ROOT/a/b; access tokens are the ones this service handed out.
    /// </summary>
    public class BaiduService : CloudService
    {
        private readonly Dictionary<string, Dictionary<string, JObject>> m_cursors = new Dictionary<string, Dictionary<string, JObject>>();
        private readonly Dictionary<string, long> m_ids = new Dictionary<string, long>();

        /// <summary>Serves the folder on http://127.0.0.1:PORT/ (a free port when port is 0).</summary>
        public BaiduService(string root, int port = 0)
            : base(root, port, "/oauth/2.0/authorize", "/oauth/2.0/token", "basic netdisk")
        {
            // Each account reports this fixed 2 TiB quota unless Quota is set, whereas Baidu
            // reports the quota of the signed-in account.
            Quota = 2L << 40;
        }

        /// <summary>Bytes the account may hold.</summary>
        public long Quota { get; set; }

        protected override Reply Dispatch(HttpListenerRequest request, string path, NameValueCollection p, byte[] body)
        {
            if (!HasAccessToken(request, p))
                return Error(401, 110, "Access token invalid or no longer valid");
            switch (path)
            {
                case "/rest/2.0/passport/users/getLoggedInUser":
                    // The user is always uid 1 with an empty portrait; Baidu returns the signed-in
                    // user's own uid and portrait.
                    return Json(200, new JObject { { "uid", 1 }, { "uname", UserName }, { "portrait", string.Empty } });
                case "/rest/2.0/pcs/quota":
                    long used = Directory.GetFiles(Root, "*", SearchOption.AllDirectories).Sum(f => new FileInfo(f).Length);
                    return Json(200, new JObject { { "quota", Quota }, { "used", used }, { "request_id", NewRequestId() } });
                case "/rest/2.0/pcs/file":
                    return FileMethod(p, request.ContentType, body);
            }
            return Error(404, 3, "Unsupported openapi method");
        }

        protected override Reply Failure(Exception e)
        {
            return Json(500, new JObject { { "error_code", 31000 }, { "error_msg", e.Message } });
        }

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
                        list.Add(Entry(ToServed(child), "fs_id", "path", "ctime", "mtime", "md5", "size", "isdir"));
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
                    string fileName;
                    byte[] data = FilePart(contentType, body, out fileName);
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
                string path = ToServed(entry);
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

            // has_more is always false, so every change comes in this one reply; Baidu may spread
            // a long diff over several replies.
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

        private static string NewRequestId()
        {
            return DateTime.UtcNow.Ticks.ToString();
        }

        private static Reply Error(int status, int code, string message)
        {
            return Json(status, new JObject { { "error_code", code }, { "error_msg", message }, { "request_id", NewRequestId() } });
        }

        private static Reply Json(int status, JObject body)
        {
            if (status == 200 && body["request_id"] == null)
                body["request_id"] = NewRequestId();
            return JsonReply(status, body);
        }

        #endregion
    }
}
