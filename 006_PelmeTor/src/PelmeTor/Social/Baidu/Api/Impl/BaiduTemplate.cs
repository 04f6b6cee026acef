/*
 * Wraps Baidu's PCS REST API and its passport user-info call behind the IFiles and IUserProfile
 * interfaces, turning each call into one asynchronous request on a single RestTemplate. Each file
 * method checks its arguments, records an OperationType, fills a NameValueCollection with a method
 * name, paths and the access token, and hands it to BuildUri. BuildUri picks the Normal, Upload or
 * Download host and returns an absolute Uri. Batch calls first pack their paths into a JSON "list"
 * with BuildJsonPath. Replies are read as JsonObject or byte[] by the converters that
 * GetMessageConverters registers.
 */
namespace PelmeTor.Social.Baidu.Api.Impl
{
    using System;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.IO;
    using System.Text;
    using System.Threading.Tasks;
    using System.Windows.Forms;

    using Common.Logging;

    using Spring.Http.Converters;
    using Spring.Json;
    using Spring.Rest.Client;
    using Spring.Social.Baidu.Api;
    using Spring.Social.OAuth2;

    using Ralbezo.DeviceUtility;

    public class BaiduTemplate : AbstractOAuth2ApiBinding, IBaidu, IFiles, IUserProfile
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(BaiduDevice));

        /// <summary>
        /// Host for metadata, listing, copy, move, delete, search and quota calls; BuildUri and
        /// ConfigureRestTemplate both choose among these three bases by OperationType.
        /// </summary>
        private static readonly Uri c_normalUriBase = new Uri("https://pcs.baidu.com/rest/2.0/pcs/");

        /// <summary>
        /// Host used only for uploads.
        /// </summary>
        private static readonly Uri c_uploadUriBase = new Uri("https://c.pcs.baidu.com/rest/2.0/pcs/");

        /// <summary>
        /// Host used only for downloads.
        /// </summary>
        private static readonly Uri c_downloadUriBase = new Uri("https://d.pcs.baidu.com/rest/2.0/pcs/");

        /// <summary>
        /// Every request goes through this template, exposed by the RestTemplate property. C# runs
        /// field initializers before the base constructor, so it already exists while
        /// base(accessToken) runs.
        /// </summary>
        private RestTemplate _restTemplate = new SyncRestTemplate();

        private string m_accessToken;

        public enum OperationType
        {
            Normal,

            Upload,

            Download
        }

        /// <summary>
        /// Last operation kind chosen by a public method; read only by ConfigureRestTemplate. Until
        /// a method sets it, it holds the enum default, Normal.
        /// </summary>
        private OperationType s_operationType;

        public BaiduTemplate(string accessToken)
            : base(accessToken)
        {
            // Set only after the base constructor returns, so code running inside
            // base(accessToken) sees this field as null.
            m_accessToken = accessToken;
        }

        /// <summary>
        /// Both facets return this same instance, so they share the token, the template and
        /// s_operationType.
        /// </summary>
        public IFiles FilesOperations { get { return this; } }

        public IUserProfile UserProfile { get { return this; } }

        private string AccessToken { get { return m_accessToken; } }

        #region IUserProfile

        public Task<JsonObject> GetUserInfo()
        {
            // The token is appended to the query text as is, without escaping, and the whole URL
            // passes through BaiduUtility.GetServiceUrl before it becomes a Uri.
            return this.RestTemplate.GetForObjectAsync<JsonObject>(new Uri(BaiduUtility.GetServiceUrl("https://openapi.baidu.com/rest/2.0/passport/users/getLoggedInUser?access_token=" + AccessToken)));
        }
        #endregion

        #region IFiles

        public Task<JsonObject> UploadAsync(Stream stream, string path, OverwriteOption overwrite)
        {
            // Argument checks throw right away, before any Task exists, so callers see these
            // exceptions synchronously.
            if (stream == null || string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("The stream or the path is not available");
            }

            // Only a FileStream is accepted, because the body part is built as a
            // FileStreamResource.
            var file = stream as FileStream;
            if (file == null)
            {
                throw new ArgumentNullException("The stream must a file stream");
            }
         
            s_operationType = OperationType.Upload;

            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "upload");
            requestParams.Add(BaiduUtility.s_sFilePath, path);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);
            // OverwriteOption.Rename sends "newcopy". Every other option value sends "overwrite".
            requestParams.Add(BaiduUtility.s_sOnDup, OverwriteOption.Rename == overwrite ? "newcopy" : "overwrite");

            IDictionary<string, object> requestBodys = new Dictionary<string, object>();
            // Sent as a form part named "file"; the ResourceHttpMessageConverter added in
            // GetMessageConverters can write this resource type.
            requestBodys.Add("file", new FileStreamResource(file));

            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(
                BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Upload),
                requestBodys);

            return result;
        }

        public Task<byte[]> DownloadAsync(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException();
            }

            s_operationType = OperationType.Download;

            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "download");
            requestParams.Add(BaiduUtility.s_sFilePath, path);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            // Read as raw bytes through the ByteArrayHttpMessageConverter and sent to the download
            // host.
            var result = this.RestTemplate.GetForObjectAsync<byte[]>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Download));
            return result;
        }

        public Task<JsonObject> CreateAsync(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException();
            }

            s_operationType = OperationType.Normal;

            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "mkdir");
            requestParams.Add(BaiduUtility.s_sFilePath, path);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            // Uses POST with a null body, because every argument travels in the query string.
            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), null);
            return result;
        }

        public Task<JsonObject> GetQuotaInfo()
        {
            s_operationType = OperationType.Normal;
    
            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "info");
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            // Targets the quota scope rather than the file scope, and needs no path.
            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeQuota, requestParams, OperationType.Normal), null);
            return result;
        }

        public Task<JsonObject> GetFileInfo(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException();
            }

            s_operationType = OperationType.Normal;
       
            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "meta");
            requestParams.Add(BaiduUtility.s_sFilePath, path);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.GetForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal));
            return result;
        }

        /// <summary>
        /// Batch metadata lookup: the paths are sent as one JSON list in the query string, not in
        /// the body.
        /// </summary>
        public Task<JsonObject> GetFileInfo(string[] path)
        {
            if (path == null || path.Length == 0)
            {
                throw new ArgumentNullException();
            }

            var param = BuildJsonPath(path);
            // Returns null rather than a Task when BuildJsonPath yields an empty string, so
            // callers must check for null before awaiting.
            if (string.IsNullOrEmpty(param))
            { 
                return null; 
            }

            s_operationType = OperationType.Normal;
          
            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "meta");
            requestParams.Add(BaiduUtility.s_sParam, param);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), null);
            return result;
        }

        public Task<JsonObject> DeltaAsync(string cursor)
        {
            s_operationType = OperationType.Normal;

            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "diff");
            // A null or empty cursor is sent as the literal text "null".
            requestParams.Add(BaiduUtility.s_sCursor, string.IsNullOrEmpty(cursor)? "null" : cursor);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.GetForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal));
            return result;
        }

        public Task<JsonObject> ListAsync(string path, string by, string order, string limit)
        {
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException();
            }

            s_operationType = OperationType.Normal;
            
            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "list");
            requestParams.Add(BaiduUtility.s_sFilePath, path);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            // The optional by, order and limit values are passed as given, with no checks, and are
            // left out when empty.
            if (!string.IsNullOrEmpty(by))
            {
                requestParams.Add(BaiduUtility.s_sBy, by);
            }

            if (!string.IsNullOrEmpty(order))
            {
                requestParams.Add(BaiduUtility.s_sOrder, order);
            }

            if (!string.IsNullOrEmpty(limit))
            {
                requestParams.Add(BaiduUtility.s_sLimit, limit);
            }

            var result = this.RestTemplate.GetForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal));
            return result;
        }

        public Task<JsonObject> CopyAsync(string from, string to)
        {
            if (string.IsNullOrEmpty(from) || string.IsNullOrEmpty(to))
            {
                throw new Exception();
            }

            // Identical source and target (compared ignoring case under the current culture)
            // return null and send nothing. MoveAsync compares ordinally, so there a case-only
            // rename is still sent.
            if (from.Equals(to, StringComparison.CurrentCultureIgnoreCase))
            {
                return null;
            }

            s_operationType = OperationType.Normal;
           
            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "copy");
            requestParams.Add(BaiduUtility.s_sFrom, from);
            requestParams.Add(BaiduUtility.s_sTo, to);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), null);
            return result;
        }

        /// <summary>
        /// Batch copy: each key is a source path and its value the target. Unlike the path-array
        /// batches, this JSON goes as the POST body, not as a query parameter.
        /// </summary>
        public Task<JsonObject> CopyAsync(NameValueCollection parameters)
        {
            if (parameters == null || parameters.Count == 0)
            {
                throw new Exception();
            }

            var param = BuildJsonPath(parameters);
            if (string.IsNullOrEmpty(param))
            { 
                return null; 
            }

            s_operationType = OperationType.Normal;
         
            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "copy");
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            // The JSON string is the request body, so StringHttpMessageConverter writes it.
            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), param);
            return result;
        }

        public Task<JsonObject> MoveAsync(string from, string to)
        {
            if (string.IsNullOrEmpty(from) || string.IsNullOrEmpty(to))
            {
                throw new Exception();
            }

            // Ordinal comparison, so "/A" to "/a" is still sent as a move.
            if (from.Equals(to, StringComparison.Ordinal))
            {
                return null;
            }

            s_operationType = OperationType.Normal;
       
            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "move");
            requestParams.Add(BaiduUtility.s_sFrom, from);
            requestParams.Add(BaiduUtility.s_sTo, to);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), null);
            return result;
        }

        /// <summary>
        /// Batch move, built the same way as the batch copy: a JSON from/to list in the POST body.
        /// </summary>
        public Task<JsonObject> MoveAsync(NameValueCollection parameters)
        {
            if (parameters == null || parameters.Count == 0)
            {
                throw new Exception();
            }

            var param = BuildJsonPath(parameters);
            if (string.IsNullOrEmpty(param))
            {
                return null;
            }

            s_operationType = OperationType.Normal;
         
            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "move");
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), param);
            return result;
        }

        public Task<JsonObject> DeleteAsync(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException();
            }

            s_operationType = OperationType.Normal;

            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "delete");
            requestParams.Add(BaiduUtility.s_sFilePath, path);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), null);
            return result;
        }

        /// <summary>
        /// Batch delete: the JSON path list from BuildJsonPath goes in the query string.
        /// </summary>
        public Task<JsonObject> DeleteAsync(string[] path)
        {
            if (path == null || path.Length == 0)
            {
                throw new ArgumentNullException();
            }

            var param = BuildJsonPath(path);
            if (string.IsNullOrEmpty(param))
            {
                return null;
            }

            s_operationType = OperationType.Normal;

            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "delete");
            requestParams.Add(BaiduUtility.s_sParam, param);
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), null);
            return result;
        }

        public Task<JsonObject> SearchAsync(string path, string keyword, bool searchAll = false)
        {
            if (string.IsNullOrEmpty(path) || string.IsNullOrEmpty(keyword))
            {
                throw new ArgumentNullException();
            }

            s_operationType = OperationType.Normal;

            NameValueCollection requestParams = new NameValueCollection();
            requestParams.Add(BaiduUtility.s_sMethod, "search");
            requestParams.Add(BaiduUtility.s_sFilePath, path);
            requestParams.Add(BaiduUtility.s_sKeyword, keyword);
            // searchAll true sends "0" and false sends "1" for the recursive flag.
            requestParams.Add(BaiduUtility.s_sRecursive, searchAll? "0": "1");
            requestParams.Add(BaiduUtility.s_sAccessToken, AccessToken);

            var result = this.RestTemplate.PostForObjectAsync<JsonObject>(BuildUri(BaiduUtility.s_sScopeFile, requestParams, OperationType.Normal), null);
            return result;
        }
        #endregion

        #region Helpers

        /// <summary>
        /// Builds "scope?k=v&amp;k=v" with each value escaped by Uri.EscapeDataString, then
        /// resolves it as a relative reference against the base host for opType. For example,
        /// values "mkdir" and "/a b" become "mkdir" and "%2Fa%20b", since the slash and the space
        /// are both escaped.
        /// </summary>
        private Uri BuildUri(string path, NameValueCollection parameters, OperationType opType)
        {
            if (parameters == null)
            {
                throw new Exception("Invalidate Argument!");
            }

            StringBuilder sb = new StringBuilder();
            sb.Append(path);
            sb.Append("?");
            // NameValueCollection enumerates distinct keys, and a key added twice yields its
            // values joined by commas. A null value is sent as an empty string.
            foreach (string key in parameters)
            {
                sb.Append(key);
                sb.Append("=");
                sb.Append(Uri.EscapeDataString(parameters[key] ?? string.Empty));
                sb.Append("&");
            }

            // Drops the trailing "&". With no parameters it would drop the "?" instead, but every
            // caller adds at least a method and the access token.
            sb.Remove(sb.Length - 1, 1);

            // The base Uri also passes through GetServiceUrl, so the opType argument, not
            // s_operationType or the template's BaseAddress, decides which host is used.
            return new Uri(new Uri(BaiduUtility.GetServiceUrl(GetBaseAddress(opType).ToString())), sb.ToString());
        }

        /// <summary>
        /// Produces {"list":[{"path":"/a"},{"path":"/b"}]} for the input ["/a", "", "/b"], skipping
        /// null or empty entries.
        /// </summary>
        private string BuildJsonPath(string[] path)
        {
            JsonArray params_list = new JsonArray();
            foreach (var p in path)
            {
                if (!string.IsNullOrEmpty(p))
                {
                    JsonObject param = new JsonObject();
                    param.AddValue("path", new JsonValue(p));
                    params_list.AddValue(param);
                }
            }

            // When the array reports IsNull, an empty string is returned, and the callers then
            // return null instead of sending a request.
            if (params_list.IsNull)
            {
                return string.Empty;
            }

            JsonObject path_param = new JsonObject();
            path_param.AddValue("list", params_list);

            return path_param.ToString();
        }

        /// <summary>
        /// Maps each key to a from and each value to a to. For {"/a":"/b", "/c":"/c"} the result is
        /// {"list":[{"from":"/a","to":"/b"}]}, because entries with an empty key or value are
        /// dropped, as are entries whose source equals their target.
        /// </summary>
        private string BuildJsonPath(NameValueCollection param)
        {
            JsonArray params_list = new JsonArray();
            foreach (string source in param)
            {
                if (!string.IsNullOrEmpty(source))
                {
                    var dest = param[source];
                    if (!string.IsNullOrEmpty(dest))
                    {
                        // The string == here is ordinal, so pairs that differ only in case are
                        // kept.
                        if (source == dest)
                        {
                            continue;
                        }
                        JsonObject src_dest = new JsonObject();
                        src_dest.AddValue("from", new JsonValue(source));
                        src_dest.AddValue("to", new JsonValue(dest));
                        params_list.AddValue(src_dest);
                    }
                }
            }

            if (params_list.IsNull)
            {
                return string.Empty;
            }

            JsonObject json_param = new JsonObject();
            json_param.AddValue("list", params_list);

            return json_param.ToString();
        }

        /// <summary>
        /// Maps every enum member to its host. The default branch is reached only by a value cast
        /// from outside the enum.
        /// </summary>
        private static Uri GetBaseAddress(OperationType opType)
        {
            switch (opType)
            {
                case OperationType.Normal:
                    return c_normalUriBase;
                case OperationType.Download:
                    return c_downloadUriBase;
                case OperationType.Upload:
                    return c_uploadUriBase;
                default:
                    throw new Exception("No support!");
            }
        }
        #endregion

        public RestTemplate RestTemplate
        {
            get { return _restTemplate; }
        }

        /// <summary>
        /// Sets the base address from s_operationType and installs BaiduErrorHandler on the
        /// template passed in. When that template is not this class's own, the method runs again on
        /// its own template, where the Equals test matches and the recursion stops. It then gives
        /// its own template this class's message converters and copies the first request
        /// interceptor from the passed template. That step requires the passed template to already
        /// hold at least one interceptor.
        /// </summary>
        protected override void ConfigureRestTemplate(RestTemplate restTemplate)
        {
            switch (s_operationType)
            {
                case OperationType.Normal:
                    restTemplate.BaseAddress = c_normalUriBase;
                    break;
                case OperationType.Upload:
                    restTemplate.BaseAddress = c_uploadUriBase;
                    break;
                case OperationType.Download:
                    restTemplate.BaseAddress = c_downloadUriBase;
                    break;
                default:
                    throw new Exception("No support!");
            }

            // The error handler is installed on whichever template is being configured, so both
            // templates get one.
            restTemplate.ErrorHandler = new BaiduErrorHandler();
           
            if (!RestTemplate.Equals(restTemplate))
            {
                this.ConfigureRestTemplate(RestTemplate);
                // Replaces the converter list of its own template, because the recursive call sets
                // only its base address and error handler.
                RestTemplate.MessageConverters = this.GetMessageConverters();
                RestTemplate.RequestInterceptors.Add(restTemplate.RequestInterceptors[0]);
            }
        }

        /// <summary>
        /// Starts from the base converters and appends ones for resources, strings, byte arrays and
        /// Baidu JSON, which together cover every body type and result type used above.
        /// </summary>
        protected override IList<IHttpMessageConverter> GetMessageConverters()
        {
            var mapper = new JsonMapper();
            // Registers JsonObjectDeserializer so that replies can be read directly as JsonObject,
            // the result type of most methods here.
            mapper.RegisterDeserializer(typeof(JsonObject), new JsonObjectDeserializer());

            IList<IHttpMessageConverter> converters = base.GetMessageConverters();
            converters.Add(new ResourceHttpMessageConverter());
            converters.Add(new StringHttpMessageConverter());
            converters.Add(new ByteArrayHttpMessageConverter());

            BaiduSpringJsonHttpMessageConverter d = new BaiduSpringJsonHttpMessageConverter(mapper);
            converters.Add(d);

            return converters;
        }
    }
}
