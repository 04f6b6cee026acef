// Stand-in for Spring.NET's Spring.Http and Spring.Http.Client: methods, media types, request entities and headers, the response and request interceptors.
using System;
using System.Collections.Specialized;
using System.IO;
using System.Net;

namespace Spring.Http
{
    /// <summary>
    /// Only GET, POST, PUT and DELETE are predefined here. Spring.NET's HttpMethod also offers
    /// HEAD, OPTIONS and TRACE.
    /// </summary>
    public sealed class HttpMethod
    {
        public static readonly HttpMethod GET = new HttpMethod("GET");
        public static readonly HttpMethod POST = new HttpMethod("POST");
        public static readonly HttpMethod PUT = new HttpMethod("PUT");
        public static readonly HttpMethod DELETE = new HttpMethod("DELETE");

        private readonly string m_method;

        /// <summary>A method by its name, also one HTTP does not define (such as MOVE).</summary>
        public HttpMethod(string method)
        {
            m_method = method;
        }

        public override string ToString()
        {
            return m_method;
        }
    }

    public class MediaType
    {
        public static readonly MediaType ALL = new MediaType("*", "*");
        public static readonly MediaType APPLICATION_JSON = new MediaType("application", "json");
        public static readonly MediaType APPLICATION_OCTET_STREAM = new MediaType("application", "octet-stream");
        public static readonly MediaType APPLICATION_FORM_URLENCODED = new MediaType("application", "x-www-form-urlencoded");
        public static readonly MediaType MULTIPART_FORM_DATA = new MediaType("multipart", "form-data");
        public static readonly MediaType TEXT_PLAIN = new MediaType("text", "plain");
        public static readonly MediaType TEXT_HTML = new MediaType("text", "html");

        public MediaType(string type, string subtype) : this(type, subtype, null) { }

        public MediaType(string type, string subtype, string charSet)
        {
            Type = type.ToLowerInvariant();
            Subtype = subtype.ToLowerInvariant();
            CharSet = charSet;
        }

        public string Type { get; private set; }

        public string Subtype { get; private set; }

        public string CharSet { get; private set; }

        /// <summary>Reads a Content-Type value such as "application/json; charset=utf-8".</summary>
        public static MediaType Parse(string mediaType)
        {
            if (string.IsNullOrEmpty(mediaType))
                return null;
            // Only the charset parameter survives parsing in this stub, and any other parameters
            // of the value are dropped. Spring.NET's MediaType keeps all of its parameters.
            string[] parts = mediaType.Split(';');
            string[] types = parts[0].Trim().Split('/');
            string charSet = null;
            for (int i = 1; i < parts.Length; i++)
            {
                string[] kv = parts[i].Split(new[] { '=' }, 2);
                if (kv.Length == 2 && kv[0].Trim().Equals("charset", StringComparison.OrdinalIgnoreCase))
                    charSet = kv[1].Trim().Trim('"');
            }
            return new MediaType(types[0], types.Length > 1 ? types[1] : "*", charSet);
        }

        /// <summary>True when this type (maybe with wildcards) covers the other one.</summary>
        public bool Includes(MediaType other)
        {
            if (other == null || Type == "*")
                return true;
            return Type == other.Type && (Subtype == "*" || Subtype == other.Subtype);
        }

        public override string ToString()
        {
            return Type + "/" + Subtype + (CharSet == null ? string.Empty : ";charset=" + CharSet);
        }
    }

    /// <summary>Request headers by name.</summary>
    public class HttpHeaders : NameValueCollection
    {
    }

    /// <summary>A request's body with its headers.</summary>
    public class HttpEntity
    {
        public HttpEntity(object body) : this(body, new HttpHeaders()) { }

        public HttpEntity(object body, HttpHeaders headers)
        {
            Body = body;
            Headers = headers;
        }

        public object Body { get; private set; }

        public HttpHeaders Headers { get; private set; }
    }

    /// <summary>A response's body read as T.</summary>
    public class HttpResponseMessage<T> where T : class
    {
        /// <summary>
        /// This stub carries only the body. Spring.NET's HttpResponseMessage also exposes the
        /// status code, status description and response headers.
        /// </summary>
        public HttpResponseMessage(T body)
        {
            Body = body;
        }

        public T Body { get; private set; }
    }
}

namespace Spring.Http.Client
{
    public interface IClientHttpResponse
    {
        HttpStatusCode StatusCode { get; }

        string StatusDescription { get; }

        string ContentType { get; }

        Stream Body { get; }
    }

    /// <summary>Runs on every request before it is sent (adds headers such as the OAuth token).</summary>
    public interface IClientHttpRequestInterceptor
    {
        void BeforeExecute(HttpWebRequest request);
    }

    internal class ClientHttpResponse : IClientHttpResponse
    {
        private readonly byte[] m_body;

        public ClientHttpResponse(HttpWebResponse response)
        {
            StatusCode = response.StatusCode;
            StatusDescription = response.StatusDescription;
            ContentType = response.ContentType;
            using (Stream stream = response.GetResponseStream())
            using (MemoryStream buffer = new MemoryStream())
            {
                stream.CopyTo(buffer);
                m_body = buffer.ToArray();
            }
        }

        public HttpStatusCode StatusCode { get; private set; }

        public string StatusDescription { get; private set; }

        public string ContentType { get; private set; }

        public Stream Body { get { return new MemoryStream(m_body, false); } }
    }
}

namespace Spring.IO
{
    /// <summary>A resource over a stream: sent as a multipart file part.</summary>
    public class StreamResource
    {
        private readonly Stream m_stream;

        public StreamResource(Stream stream)
        {
            m_stream = stream;
        }

        public virtual Uri Uri { get { return null; } }

        public Stream GetStream()
        {
            return m_stream;
        }
    }
}
