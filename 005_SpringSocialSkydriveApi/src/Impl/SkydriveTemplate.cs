/*
 * Implements the ISkydrive calls on top of Spring's RestTemplate. Each public method builds an
 * address below the v5.0 API base, which is redirected when ServiceBaseUrl is set, and sends it
 * either as a typed GET or through Exchange or Download. Those two wrap RestTemplate.ExchangeAsync
 * in Then, which rethrows a failed request's inner exception unchanged and otherwise maps the
 * response. ConfigureRestTemplate installs SkydriveErrorHandler, which turns error answers into
 * SkydriveApiException with a kind chosen by status code. It also installs a JSON converter whose
 * EntryDeserializer builds Entry objects and recurses into folder listings.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Spring.Http;
using Spring.Http.Client;
using Spring.Http.Converters;
using Spring.Http.Converters.Json;
using Spring.IO;
using Spring.Json;
using Spring.Rest.Client;
using Spring.Rest.Client.Support;
using Spring.Social.OAuth2;

namespace Spring.Social.Skydrive.Api.Impl
{
    /// <summary>
    /// The Skydrive API over the Live REST service (v5.0), bound to one access token.
    /// Objects are addressed by id ("me/skydrive" is the root folder); errors come as SkydriveApiException.
    /// </summary>
    public class SkydriveTemplate : AbstractOAuth2ApiBinding, ISkydrive
    {
        private static readonly string c_apiBase = "https://apis.live.net/v5.0/";
        /// <summary>
        /// MOVE is not one of HttpMethod's predefined verbs, so it is created by name for
        /// MoveAsync.
        /// </summary>
        private static readonly HttpMethod MOVE = new HttpMethod("MOVE");

        /// <summary>
        /// Base URL (http allowed) that takes the place of the Live hosts in every service address;
        /// empty: the addresses stay as written. Read from the appSettings key "LiveServiceBaseUrl".
        /// </summary>
        public static string ServiceBaseUrl = System.Configuration.ConfigurationManager.AppSettings["LiveServiceBaseUrl"];

        public SkydriveTemplate(string accessToken)
            : base(accessToken)
        {
        }

        /// <summary>
        /// Keeps only the path and query of url and resolves them against ServiceBaseUrl, so the
        /// scheme and host change while the path stays. Because PathAndQuery starts with a slash,
        /// any path inside ServiceBaseUrl itself is replaced. For example, the API base keeps its
        /// /v5.0/ path under the new host.
        /// </summary>
        public static string GetServiceUrl(string url)
        {
            // Null or empty means no redirect: url comes back exactly as given.
            if (string.IsNullOrEmpty(ServiceBaseUrl)) return url;
            return new Uri(new Uri(ServiceBaseUrl), new Uri(url).PathAndQuery).ToString();
        }

        #region ISkydrive

        public Task<Entry> GetUserProfileAsync()
        {
            return RestTemplate.GetForObjectAsync<Entry>(BuildUrl("me"));
        }

        public Task<Entry> GetAsync(string id)
        {
            return RestTemplate.GetForObjectAsync<Entry>(BuildUrl(id));
        }

        public Task<Entry> GetFilesAsync(string id)
        {
            // The listing arrives as one Entry whose data holds the folder's children.
            return RestTemplate.GetForObjectAsync<Entry>(BuildUrl(id + "/files"));
        }

        public Task<SkydriveFileContent> DownloadAsync(string id)
        {
            return DownloadAsync(id, CancellationToken.None);
        }

        public Task<SkydriveFileContent> DownloadAsync(string id, CancellationToken cancellationToken)
        {
            // Empty headers, so the whole file is requested.
            return Download(id, new HttpHeaders(), cancellationToken);
        }

        public Task<SkydriveFileContent> DownloadPartialFileAsync(string path, long startOffset, long length)
        {
            return DownloadPartialFileAsync(path, startOffset, length, CancellationToken.None);
        }

        public Task<SkydriveFileContent> DownloadPartialFileAsync(string path, long startOffset, long length, CancellationToken cancellationToken)
        {
            HttpHeaders headers = new HttpHeaders();
            // A Range header is inclusive at both ends, so the last byte is start+length-1. For
            // example, start 100 and length 50 give bytes=100-149.
            headers.Add("Range", string.Format("bytes={0}-{1}", startOffset, startOffset + length - 1));
            return Download(path, headers, cancellationToken);
        }

        public Task<Entry> MoveAsync(string fromPath, string toPath)
        {
            JsonObject request = new JsonObject();
            request.AddValue("destination", new JsonValue(toPath));
            // The JSON body names the destination. The result is the Entry of the object after the
            // move.
            return Exchange<Entry>(BuildUrl(fromPath), MOVE, request, CancellationToken.None);
        }

        public Task DeleteAsync(string id)
        {
            // Typed as byte[] only so that any body is read and dropped; the returned Task carries
            // no value.
            return Exchange<byte[]>(BuildUrl(id), HttpMethod.DELETE, null, CancellationToken.None);
        }

        public Task<Entry> UploadAsync(Stream stream, string fileName, string id, OverwriteOption overwrite)
        {
            return UploadAsync(stream, fileName, id, overwrite, CancellationToken.None);
        }

        public Task<Entry> UploadAsync(Stream stream, string fileName, string id, OverwriteOption overwrite, CancellationToken cancellationToken)
        {
            // Copies the stream into memory synchronously, from its current position, before the
            // request starts. The whole content is then sent as the PUT body.
            MemoryStream content = new MemoryStream();
            stream.CopyTo(content);
            // The file name is escaped as one path segment. For example, folder id "f", fileName
            // "a b.txt" and an option other than Overwrite or Rename give
            // f/files/a%20b.txt?overwrite=false.
            Uri url = BuildUrl(id + "/files/" + Uri.EscapeDataString(fileName) + "?overwrite=" + GetOverwrite(overwrite));
            return Exchange<Entry>(url, HttpMethod.PUT, content.ToArray(), cancellationToken);
        }

        public Task<Entry> UploadAsyncPost(FileStream stream, string fileName, string id, OverwriteOption overwrite)
        {
            return UploadAsyncPost(stream, fileName, id, overwrite, CancellationToken.None);
        }

        public Task<Entry> UploadAsyncPost(FileStream stream, string fileName, string id, OverwriteOption overwrite, CancellationToken cancellationToken)
        {
            // A multipart form with one part named "file". NamedStreamResource carries the name
            // the file is to have, and the FileStream is passed on rather than copied here.
            IDictionary<string, object> parts = new Dictionary<string, object>();
            parts.Add("file", new NamedStreamResource(stream, fileName));
            Uri url = BuildUrl(id + "/files?overwrite=" + GetOverwrite(overwrite));
            return Exchange<Entry>(url, HttpMethod.POST, parts, cancellationToken);
        }

        public Task<Entry> CreateFolderAsync(string id, string name)
        {
            JsonObject request = new JsonObject();
            request.AddValue("name", new JsonValue(name));
            // A POST with a name to a folder's id creates a child folder inside it.
            return Exchange<Entry>(BuildUrl(id), HttpMethod.POST, request, CancellationToken.None);
        }

        public Task<Entry> UpdateAsync(string id, NameValueCollection param)
        {
            return UpdateAsync(id, param, CancellationToken.None);
        }

        public Task<Entry> UpdateAsync(string id, NameValueCollection param, CancellationToken cancellationToken)
        {
            JsonObject request = new JsonObject();
            // Each key becomes one JSON string field. A key holding several values sends them as
            // NameValueCollection's indexer joins them, comma-separated.
            foreach (string key in param)
                request.AddValue(key, new JsonValue(param[key]));
            return Exchange<Entry>(BuildUrl(id), HttpMethod.PUT, request, cancellationToken);
        }

        #endregion

        protected override void ConfigureRestTemplate(RestTemplate restTemplate)
        {
            restTemplate.ErrorHandler = new SkydriveErrorHandler();
            // Replaces the whole converter list with the one built below.
            restTemplate.MessageConverters = GetMessageConverters();
        }

        protected override IList<IHttpMessageConverter> GetMessageConverters()
        {
            JsonMapper mapper = new JsonMapper();
            // With this registration, every Entry in a response, including items nested in a
            // listing, is built by EntryDeserializer.
            mapper.RegisterDeserializer(typeof(Entry), new EntryDeserializer());

            IList<IHttpMessageConverter> converters = base.GetMessageConverters();
            converters.Add(new ByteArrayHttpMessageConverter());
            converters.Add(new SpringJsonHttpMessageConverter(mapper));
            return converters;
        }

        private static Uri BuildUrl(string path)
        {
            // Plain concatenation: path is appended unescaped after the base, so ids that contain
            // slashes, such as me/skydrive, keep them.
            return new Uri(GetServiceUrl(c_apiBase) + path);
        }

        /// <summary>
        /// Maps the option to the overwrite query value. Any value other than Overwrite or Rename
        /// sends "false".
        /// </summary>
        private static string GetOverwrite(OverwriteOption overwrite)
        {
            switch (overwrite)
            {
                case OverwriteOption.Overwrite:
                    return "true";
                case OverwriteOption.Rename:
                    return "ChooseNewName";
                default:
                    return "false";
            }
        }

        private Task<SkydriveFileContent> Download(string id, HttpHeaders headers, CancellationToken cancellationToken)
        {
            // Appends /content to the id. A response with no body becomes an empty byte array,
            // never null.
            return Then(RestTemplate.ExchangeAsync<byte[]>(BuildUrl(id + "/content"), HttpMethod.GET, new HttpEntity(null, headers), cancellationToken),
                response => new SkydriveFileContent(response.Body ?? new byte[0]));
        }

        private Task<T> Exchange<T>(Uri url, HttpMethod method, object body, CancellationToken cancellationToken) where T : class
        {
            // Keeps only the response body; status and headers are dropped. Error statuses have
            // already been thrown by SkydriveErrorHandler and reach the task as faults.
            return Then(RestTemplate.ExchangeAsync<T>(url, method, new HttpEntity(body), cancellationToken), response => response.Body);
        }

        /// <summary>The result of the finished task, its error thrown as it is (not wrapped once more).</summary>
        private static Task<TResult> Then<T, TResult>(Task<T> task, Func<T, TResult> result)
        {
            // With ExecuteSynchronously, the mapping may run on the thread that completed the
            // request instead of being scheduled separately.
            return task.ContinueWith(done =>
            {
                if (done.IsFaulted)
                    ExceptionDispatchInfo.Capture(done.Exception.InnerException).Throw();
                return result(done.Result);
            }, TaskContinuationOptions.ExecuteSynchronously);
        }

        /// <summary>A file part sent under the name the file is to have.</summary>
        private class NamedStreamResource : StreamResource
        {
            private readonly string m_fileName;

            public NamedStreamResource(Stream stream, string fileName) : base(stream)
            {
                m_fileName = fileName;
            }

            public override Uri Uri
            {
                // Escaping keeps names containing spaces or reserved characters a valid URI. For
                // example, "a b.txt" ends the URI in a%20b.txt.
                get { return new Uri("file:///" + Uri.EscapeDataString(m_fileName)); }
            }
        }
    }

    /// <summary>Turns the service's error answers ({"error":{"code","message"}}) into SkydriveApiException by status.</summary>
    class SkydriveErrorHandler : DefaultResponseErrorHandler
    {
        /// <summary>
        /// Reads the whole body as UTF-8, then prefers the service's own message over the HTTP
        /// status text.
        /// </summary>
        public override void HandleError(Uri requestUri, HttpMethod requestMethod, IClientHttpResponse response)
        {
            string body;
            using (StreamReader reader = new StreamReader(response.Body, Encoding.UTF8))
                body = reader.ReadToEnd();
            string message = response.StatusDescription;
            try
            {
                // A body that is not JSON, or that lacks error or message, throws here and falls
                // through to the catch.
                message = JsonValue.Parse(body).GetValue<JsonValue>("error").GetValue<string>("message");
            }
            catch (Exception)
            {
                // not the service's error object: the status text stays
            }
            // Always throws, so a request with an error status never yields a result.
            throw new SkydriveApiException(message, GetError(response.StatusCode));
        }

        /// <summary>
        /// Statuses not listed, such as 409 or 429, map to Unknown.
        /// </summary>
        private static SkydriveApiError GetError(HttpStatusCode statusCode)
        {
            switch ((int)statusCode)
            {
                case 400: return SkydriveApiError.BadParameter;
                case 401: return SkydriveApiError.NotAuthorized;
                case 403: return SkydriveApiError.OperationNotPermitted;
                case 404: return SkydriveApiError.PathNotFound;
                case 406: return SkydriveApiError.TooManyEntries;
                case 411: return SkydriveApiError.ChunkedEncodingNotSupported;
                case 415: return SkydriveApiError.ThumbnailNotSupported;
                case 416: return SkydriveApiError.RequestedRangeNotSatisfiable;
                case 500: return SkydriveApiError.Server;
                case 502: return SkydriveApiError.ServerDown;
                case 503: return SkydriveApiError.ServerOverloadedOrRateLimitExceeded;
                case 507: return SkydriveApiError.StorageQuotaExceeded;
                default: return SkydriveApiError.Unknown;
            }
        }
    }

    /// <summary>Reads a Live object, or a folder listing with its items by name.</summary>
    class EntryDeserializer : IJsonDeserializer
    {
        /// <summary>
        /// Absent members stay null. Each item in data is read by this same method, so nested
        /// listings are read at any depth. Items are keyed by name, and a later item with the same
        /// name replaces an earlier one.
        /// </summary>
        public object Deserialize(JsonValue value, JsonMapper mapper)
        {
            Entry entry = new Entry();
            entry.id = Get<string>(value, "id");
            entry.name = Get<string>(value, "name");
            entry.type = Get<string>(value, "type");
            entry.size = Get<int?>(value, "size");
            entry.created_time = Get<DateTime?>(value, "created_time");
            entry.updated_time = Get<DateTime?>(value, "updated_time");
            if (value.ContainsName("data"))
            {
                entry.data = new Dictionary<string, Entry>();
                foreach (JsonValue item in value.GetValues("data"))
                {
                    Entry child = (Entry)Deserialize(item, mapper);
                    entry.data[child.name] = child;
                }
            }
            return entry;
        }

        private static T Get<T>(JsonValue value, string name)
        {
            // An absent member gives default(T), which is null for the string and nullable fields
            // read above.
            return value.ContainsName(name) ? value.GetValue<T>(name) : default(T);
        }
    }
}
