// Stand-in for the Live services (OAuth sign-in and tokens; the REST API v5.0 on the user's Skydrive: objects, folder
// listings, create folder, upload, download with Range, move, update, delete), answering on 127.0.0.1 from a folder on disk.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json.Linq;

namespace CloudServers
{
    /// <summary>
    /// The Live API under /v5.0/: "me", and objects by id, "me/skydrive" being the root folder (ROOT on disk).
    /// Ids ("folder.N", "file.N") are given on first sight and stay with their file or folder while the API moves or renames it.
    /// </summary>
    public class LiveService : CloudService
    {
        private const string c_api = "/v5.0/";

        private readonly Dictionary<string, string> m_paths = new Dictionary<string, string>();
        private readonly Dictionary<string, string> m_ids = new Dictionary<string, string>();
        private int m_lastId;

        /// <summary>Serves the folder on http://127.0.0.1:PORT/ (a free port when port is 0).</summary>
        public LiveService(string root, int port = 0)
            : base(root, port, "/oauth20_authorize.srf", "/oauth20_token.srf", "wl.signin wl.offline_access wl.skydrive_update")
        {
        }

        protected override Reply Dispatch(HttpListenerRequest request, string path, NameValueCollection p, byte[] body)
        {
            if (!HasAccessToken(request, p))
                return Error(401, "request_token_invalid", "The access token isn't valid.");
            if (!path.StartsWith(c_api))
                return Error(404, "request_url_invalid", string.Format("The URL '{0}' isn't valid.", path));
            List<string> segments = path.Substring(c_api.Length).Split('/').Select(Uri.UnescapeDataString).ToList();
            if (segments.Count == 1 && segments[0] == "me")
                return JsonReply(200, new JObject { { "id", "user.1" }, { "name", UserName } });

            string id = segments[0];
            if (segments.Count > 1 && id == "me" && segments[1] == "skydrive")
            {
                id = Id("/");
                segments.RemoveAt(0);
            }
            segments.RemoveAt(0);
            string served;
            if (!m_paths.TryGetValue(id, out served) || !Exists(served))
                return Error(404, "resource_not_found", string.Format("The resource '{0}' doesn't exist.", id));
            bool isFolder = Directory.Exists(Map(served));

            switch (request.HttpMethod + " " + string.Join("/", segments.Take(1)))
            {
                case "GET ":
                    return JsonReply(200, Describe(served));
                case "GET files":
                    if (!isFolder)
                        break;
                    JArray data = new JArray();
                    // The whole listing comes in one reply and limit and offset are ignored,
                    // unlike Live, which pages listings with them.
                    foreach (string child in Directory.GetFileSystemEntries(Map(served)).OrderBy(c => c, StringComparer.Ordinal))
                        data.Add(Describe(ToServed(child)));
                    return JsonReply(200, new JObject { { "data", data } });
                case "GET content":
                    if (isFolder)
                        break;
                    return Content(served, request.Headers["Range"]);
                case "POST ":
                    if (!isFolder)
                        break;
                    string name = (string)JObject.Parse(Encoding.UTF8.GetString(body))["name"];
                    string folder = Child(served, name);
                    if (folder == null || Exists(folder))
                        return Error(400, "resource_already_exists", string.Format("The resource '{0}' already exists or can't be made.", name));
                    Directory.CreateDirectory(Map(folder));
                    return JsonReply(201, Describe(folder));
                case "POST files":
                    string fileName;
                    byte[] part = FilePart(request.ContentType, body, out fileName);
                    if (!isFolder || part == null)
                        break;
                    return Upload(served, fileName, part, p["overwrite"]);
                case "PUT files":
                    if (!isFolder || segments.Count != 2)
                        break;
                    return Upload(served, segments[1], body, p["overwrite"]);
                case "PUT ":
                    string newName = (string)JObject.Parse(Encoding.UTF8.GetString(body))["name"];
                    if (newName == null || served == "/")
                        return JsonReply(200, Describe(served));
                    return Move(served, Parent(served), newName, 200);
                case "MOVE ":
                    string destination;
                    string destinationId = (string)JObject.Parse(Encoding.UTF8.GetString(body))["destination"];
                    if (destinationId == null || !m_paths.TryGetValue(destinationId, out destination) || !Directory.Exists(Map(destination)))
                        return Error(404, "resource_not_found", string.Format("The resource '{0}' doesn't exist.", destinationId));
                    return Move(served, destination, Path.GetFileName(served), 201);
                case "DELETE ":
                    if (served == "/")
                        break;
                    if (isFolder)
                        Directory.Delete(Map(served), true);
                    else
                        File.Delete(Map(served));
                    Rename(served, null);
                    return new Reply { Status = 204, ContentType = "text/plain", Body = new byte[0] };
            }
            return Error(400, "request_url_invalid", string.Format("The request {0} {1} isn't valid.", request.HttpMethod, path));
        }

        protected override Reply Failure(Exception e)
        {
            return Error(500, "server_internal_error", e.Message);
        }

        /// <summary>The file's bytes; a Range "bytes=first-last" (last optional) gives that part with 206.</summary>
        private Reply Content(string served, string range)
        {
            byte[] data = File.ReadAllBytes(Map(served));
            if (range == null)
                return new Reply { Status = 200, ContentType = "application/octet-stream", Body = data };
            string[] bounds = range.Substring(range.IndexOf('=') + 1).Split('-');
            long first, last;
            if (!long.TryParse(bounds[0], out first) || first >= data.Length)
                return Error(416, "request_range_invalid", string.Format("The range '{0}' isn't valid.", range));
            if (bounds.Length < 2 || !long.TryParse(bounds[1], out last) || last >= data.Length)
                last = data.Length - 1;
            return new Reply
            {
                Status = 206, ContentType = "application/octet-stream", ContentRange = string.Format("bytes {0}-{1}/{2}", first, last, data.Length),
                Body = data.Skip((int)first).Take((int)(last - first + 1)).ToArray()
            };
        }

        /// <summary>Stores the file in the folder; overwrite "false" refuses an existing name, "ChooseNewName" picks a free one.</summary>
        private Reply Upload(string folder, string name, byte[] data, string overwrite)
        {
            string file = Child(folder, name);
            for (int n = 1; file != null && Exists(file) && overwrite == "ChooseNewName"; n++)
                file = Child(folder, Path.GetFileNameWithoutExtension(name) + " (" + n + ")" + Path.GetExtension(name));
            if (file == null || Directory.Exists(Map(file)) || (File.Exists(Map(file)) && overwrite == "false"))
                return Error(400, "resource_already_exists", string.Format("The resource '{0}' already exists or can't be made.", name));
            File.WriteAllBytes(Map(file), data);
            return JsonReply(201, Describe(file));
        }

        private Reply Move(string served, string folder, string name, int status)
        {
            string target = Child(folder, name);
            if (target == null || Exists(target))
                return Error(400, "resource_already_exists", string.Format("The resource '{0}' already exists or can't be made.", name));
            if (Directory.Exists(Map(served)))
                Directory.Move(Map(served), Map(target));
            else
                File.Move(Map(served), Map(target));
            Rename(served, target);
            return JsonReply(status, Describe(target));
        }

        /// <summary>Carries the ids of the path and all below it over to the new path (to null: forgets them).</summary>
        private void Rename(string from, string to)
        {
            foreach (KeyValuePair<string, string> item in m_ids.Where(i => i.Key == from || i.Key.StartsWith(from + "/")).ToList())
            {
                m_ids.Remove(item.Key);
                m_paths.Remove(item.Value);
                if (to == null)
                    continue;
                string moved = to + item.Key.Substring(from.Length);
                m_ids[moved] = item.Value;
                m_paths[item.Value] = moved;
            }
        }

        private JObject Describe(string served)
        {
            string full = Map(served);
            bool isFolder = Directory.Exists(full);
            FileSystemInfo info = isFolder ? (FileSystemInfo)new DirectoryInfo(full) : new FileInfo(full);
            long size = isFolder ? Directory.GetFiles(full, "*", SearchOption.AllDirectories).Sum(f => new FileInfo(f).Length) : ((FileInfo)info).Length;
            // Objects carry only these fields; Live objects also carry others, such as link and
            // upload_location.
            return new JObject
            {
                { "id", Id(served) }, { "name", served == "/" ? "SkyDrive" : info.Name }, { "type", isFolder ? "folder" : "file" },
                { "size", size }, { "parent_id", served == "/" ? null : Id(Parent(served)) },
                { "created_time", Iso(info.CreationTimeUtc) }, { "updated_time", Iso(info.LastWriteTimeUtc) }
            };
        }

        private string Id(string served)
        {
            string id;
            if (!m_ids.TryGetValue(served, out id))
            {
                // Ids here are a type prefix and a counter, such as "file.3", whereas Live ids
                // also carry the owner's id.
                id = (Directory.Exists(Map(served)) ? "folder." : "file.") + ++m_lastId;
                m_ids[served] = id;
                m_paths[id] = served;
            }
            return id;
        }

        private static string Parent(string served)
        {
            int at = served.LastIndexOf('/');
            return at <= 0 ? "/" : served.Substring(0, at);
        }

        /// <summary>The path of the named item in the folder; null for a name that is no single item's.</summary>
        private static string Child(string folder, string name)
        {
            if (string.IsNullOrEmpty(name) || name == "." || name == ".." || name.IndexOfAny(new[] { '/', '\\' }) >= 0)
                return null;
            return folder.TrimEnd('/') + "/" + name;
        }

        private static string Iso(DateTime utc)
        {
            return utc.ToString("yyyy-MM-dd'T'HH:mm:ss'+0000'", CultureInfo.InvariantCulture);
        }

        private static Reply Error(int status, string code, string message)
        {
            return JsonReply(status, new JObject { { "error", new JObject { { "code", code }, { "message", message } } } });
        }
    }
}
