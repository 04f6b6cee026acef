// Stand-in for Spring.NET's Spring.Http.Converters: turn request objects into bodies and response bodies into objects.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Spring.Http.Client;
using Spring.IO;
using Spring.Json;

namespace Spring.Http.Converters
{
    public interface IHttpMessageConverter
    {
        bool CanRead(Type type, MediaType mediaType);

        bool CanWrite(Type type, MediaType mediaType);

        object Read(Type type, IClientHttpResponse response);

        void Write(object content, HttpWebRequest request);
    }

    /// <summary>Base of the converters: each reads or writes only the bodies the parts exchange.</summary>
    public abstract class AbstractHttpMessageConverter : IHttpMessageConverter
    {
        protected AbstractHttpMessageConverter(params MediaType[] supportedMediaTypes)
        {
            SupportedMediaTypes = new List<MediaType>(supportedMediaTypes);
        }

        public IList<MediaType> SupportedMediaTypes { get; private set; }

        protected virtual bool CanReadType(Type type)
        {
            return false;
        }

        protected virtual bool CanWriteType(Type type)
        {
            return false;
        }

        public bool CanRead(Type type, MediaType mediaType)
        {
            return CanReadType(type) && SupportedMediaTypes.Any(m => m.Includes(mediaType));
        }

        public bool CanWrite(Type type, MediaType mediaType)
        {
            return CanWriteType(type) && SupportedMediaTypes.Any(m => m.Includes(mediaType));
        }

        public object Read(Type type, IClientHttpResponse response)
        {
            using (Stream body = response.Body)
            using (MemoryStream buffer = new MemoryStream())
            {
                body.CopyTo(buffer);
                return ReadInternal(type, buffer.ToArray(), MediaType.Parse(response.ContentType));
            }
        }

        public void Write(object content, HttpWebRequest request)
        {
            string contentType;
            byte[] body = WriteInternal(content, out contentType);
            request.ContentType = contentType;
            request.ContentLength = body.Length;
            using (Stream stream = request.GetRequestStream())
            {
                stream.Write(body, 0, body.Length);
            }
        }

        protected virtual object ReadInternal(Type type, byte[] body, MediaType contentType)
        {
            throw new NotSupportedException();
        }

        protected virtual byte[] WriteInternal(object content, out string contentType)
        {
            throw new NotSupportedException();
        }

        protected static Encoding GetEncoding(MediaType contentType)
        {
            return contentType != null && contentType.CharSet != null ? Encoding.GetEncoding(contentType.CharSet) : Encoding.UTF8;
        }
    }

    /// <summary>Writes a string body as text/plain.</summary>
    public class StringHttpMessageConverter : AbstractHttpMessageConverter
    {
        /// <summary>
        /// Unlike Spring.NET's StringHttpMessageConverter, which also reads response bodies as
        /// strings, this stub never reads: CanReadType is left false, so it only writes strings.
        /// </summary>
        public StringHttpMessageConverter() : base(MediaType.TEXT_PLAIN, MediaType.ALL) { }

        protected override bool CanWriteType(Type type)
        {
            return type == typeof(string);
        }

        protected override byte[] WriteInternal(object content, out string contentType)
        {
            contentType = "text/plain;charset=utf-8";
            return Encoding.UTF8.GetBytes((string)content);
        }
    }

    /// <summary>Reads any response body as its bytes; writes bytes as application/octet-stream.</summary>
    public class ByteArrayHttpMessageConverter : AbstractHttpMessageConverter
    {
        public ByteArrayHttpMessageConverter() : base(MediaType.ALL) { }

        protected override bool CanReadType(Type type)
        {
            return type == typeof(byte[]);
        }

        protected override bool CanWriteType(Type type)
        {
            return type == typeof(byte[]);
        }

        protected override object ReadInternal(Type type, byte[] body, MediaType contentType)
        {
            return body;
        }

        protected override byte[] WriteInternal(object content, out string contentType)
        {
            contentType = MediaType.APPLICATION_OCTET_STREAM.ToString();
            return (byte[])content;
        }
    }

    /// <summary>A resource body on its own: the parts send resources only as multipart parts (see the form converter).</summary>
    public class ResourceHttpMessageConverter : AbstractHttpMessageConverter
    {
        /// <summary>
        /// This stub overrides neither CanReadType nor CanWriteType, so CanRead and CanWrite are
        /// always false. Spring.NET's ResourceHttpMessageConverter reads and writes resource
        /// bodies.
        /// </summary>
        public ResourceHttpMessageConverter() : base(MediaType.ALL) { }
    }

    /// <summary>
    /// Form bodies: a NameValueCollection as application/x-www-form-urlencoded,
    /// a dictionary of resources (files) as multipart/form-data.
    /// </summary>
    public class FormHttpMessageConverter : AbstractHttpMessageConverter
    {
        /// <summary>
        /// Form bodies are only written here, never read, because CanReadType stays false.
        /// Spring.NET's FormHttpMessageConverter also reads application/x-www-form-urlencoded
        /// responses into a NameValueCollection.
        /// </summary>
        public FormHttpMessageConverter() : base(MediaType.APPLICATION_FORM_URLENCODED, MediaType.MULTIPART_FORM_DATA) { }

        protected override bool CanWriteType(Type type)
        {
            return typeof(NameValueCollection).IsAssignableFrom(type) || typeof(IDictionary<string, object>).IsAssignableFrom(type);
        }

        protected override byte[] WriteInternal(object content, out string contentType)
        {
            NameValueCollection form = content as NameValueCollection;
            if (form != null)
            {
                contentType = MediaType.APPLICATION_FORM_URLENCODED.ToString();
                List<string> pairs = new List<string>();
                foreach (string key in form)
                    foreach (string value in form.GetValues(key) ?? new string[0])
                        pairs.Add(Uri.EscapeDataString(key) + "=" + Uri.EscapeDataString(value ?? string.Empty));
                return Encoding.UTF8.GetBytes(string.Join("&", pairs));
            }

            string boundary = "----SpringFormBoundary" + Guid.NewGuid().ToString("N");
            contentType = MediaType.MULTIPART_FORM_DATA + "; boundary=" + boundary;
            using (MemoryStream body = new MemoryStream())
            {
                foreach (KeyValuePair<string, object> part in (IDictionary<string, object>)content)
                {
                    // Every multipart value is cast to StreamResource, so a plain string value
                    // fails with an InvalidCastException. Spring.NET's form converter also accepts
                    // string values and writes each as its own part.
                    StreamResource resource = (StreamResource)part.Value;
                    string fileName = resource.Uri == null ? part.Key : System.IO.Path.GetFileName(resource.Uri.LocalPath);
                    StringBuilder header = new StringBuilder();
                    header.Append("--").Append(boundary).Append("\r\n");
                    header.Append("Content-Disposition: form-data; name=\"").Append(part.Key).Append('"');
                    header.Append("; filename=\"").Append(fileName).Append("\"\r\n");
                    header.Append("Content-Type: ").Append(MediaType.APPLICATION_OCTET_STREAM).Append("\r\n\r\n");
                    byte[] head = Encoding.UTF8.GetBytes(header.ToString());
                    body.Write(head, 0, head.Length);
                    resource.GetStream().CopyTo(body);
                    body.Write(Encoding.ASCII.GetBytes("\r\n"), 0, 2);
                }
                byte[] tail = Encoding.ASCII.GetBytes("--" + boundary + "--\r\n");
                body.Write(tail, 0, tail.Length);
                return body.ToArray();
            }
        }
    }
}

namespace Spring.Http.Converters.Json
{
    /// <summary>Reads JSON bodies into JSON values (through the mapper); writes JSON values as their text.</summary>
    public class SpringJsonHttpMessageConverter : AbstractHttpMessageConverter
    {
        private readonly JsonMapper m_mapper;

        public SpringJsonHttpMessageConverter(JsonMapper jsonMapper) : base(MediaType.APPLICATION_JSON)
        {
            m_mapper = jsonMapper;
        }

        protected override bool CanReadType(Type type)
        {
            return m_mapper.CanDeserialize(type);
        }

        /// <summary>
        /// Only JsonValue instances can be written in this stub. Spring.NET's JSON converter also
        /// writes other objects through serializers registered on its JsonMapper.
        /// </summary>
        protected override bool CanWriteType(Type type)
        {
            return typeof(JsonValue).IsAssignableFrom(type);
        }

        protected override object ReadInternal(Type type, byte[] body, MediaType contentType)
        {
            return m_mapper.Deserialize(type, JsonValue.Parse(GetEncoding(contentType).GetString(body)));
        }

        protected override byte[] WriteInternal(object content, out string contentType)
        {
            contentType = MediaType.APPLICATION_JSON + ";charset=utf-8";
            return Encoding.UTF8.GetBytes(content.ToString());
        }
    }
}
