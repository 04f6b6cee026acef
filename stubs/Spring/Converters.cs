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

    public abstract class AbstractHttpMessageConverter : IHttpMessageConverter
    {
        protected AbstractHttpMessageConverter(params MediaType[] supportedMediaTypes)
        {
            SupportedMediaTypes = new List<MediaType>(supportedMediaTypes);
        }

        public IList<MediaType> SupportedMediaTypes { get; set; }

        protected abstract bool Supports(Type type);

        public virtual bool CanRead(Type type, MediaType mediaType)
        {
            return Supports(type) && SupportedMediaTypes.Any(m => m.Includes(mediaType));
        }

        public virtual bool CanWrite(Type type, MediaType mediaType)
        {
            return Supports(type) && SupportedMediaTypes.Any(m => m.Includes(mediaType));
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

        protected abstract object ReadInternal(Type type, byte[] body, MediaType contentType);

        protected abstract byte[] WriteInternal(object content, out string contentType);

        protected static Encoding GetEncoding(MediaType contentType)
        {
            return contentType != null && contentType.CharSet != null ? Encoding.GetEncoding(contentType.CharSet) : Encoding.UTF8;
        }
    }

    public class StringHttpMessageConverter : AbstractHttpMessageConverter
    {
        public StringHttpMessageConverter() : base(MediaType.TEXT_PLAIN, MediaType.ALL) { }

        protected override bool Supports(Type type)
        {
            return type == typeof(string);
        }

        protected override object ReadInternal(Type type, byte[] body, MediaType contentType)
        {
            return GetEncoding(contentType).GetString(body);
        }

        protected override byte[] WriteInternal(object content, out string contentType)
        {
            contentType = "text/plain;charset=utf-8";
            return Encoding.UTF8.GetBytes((string)content);
        }
    }

    public class ByteArrayHttpMessageConverter : AbstractHttpMessageConverter
    {
        public ByteArrayHttpMessageConverter() : base(MediaType.ALL) { }

        protected override bool Supports(Type type)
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

    public class ResourceHttpMessageConverter : AbstractHttpMessageConverter
    {
        public ResourceHttpMessageConverter() : base(MediaType.ALL) { }

        protected override bool Supports(Type type)
        {
            return typeof(IResource).IsAssignableFrom(type);
        }

        protected override object ReadInternal(Type type, byte[] body, MediaType contentType)
        {
            return new StreamResource(new MemoryStream(body, false));
        }

        protected override byte[] WriteInternal(object content, out string contentType)
        {
            contentType = MediaType.APPLICATION_OCTET_STREAM.ToString();
            return ReadAll((IResource)content);
        }

        internal static byte[] ReadAll(IResource resource)
        {
            using (MemoryStream buffer = new MemoryStream())
            {
                resource.GetStream().CopyTo(buffer);
                return buffer.ToArray();
            }
        }
    }

    /// <summary>
    /// Form bodies: a NameValueCollection as application/x-www-form-urlencoded,
    /// a dictionary of parts (strings or resources) as multipart/form-data.
    /// </summary>
    public class FormHttpMessageConverter : AbstractHttpMessageConverter
    {
        public FormHttpMessageConverter() : base(MediaType.APPLICATION_FORM_URLENCODED, MediaType.MULTIPART_FORM_DATA) { }

        protected override bool Supports(Type type)
        {
            return typeof(NameValueCollection).IsAssignableFrom(type) || typeof(IDictionary<string, object>).IsAssignableFrom(type);
        }

        public override bool CanRead(Type type, MediaType mediaType)
        {
            return typeof(NameValueCollection).IsAssignableFrom(type) && MediaType.APPLICATION_FORM_URLENCODED.Includes(mediaType);
        }

        protected override object ReadInternal(Type type, byte[] body, MediaType contentType)
        {
            NameValueCollection form = new NameValueCollection();
            foreach (string pair in GetEncoding(contentType).GetString(body).Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] kv = pair.Split(new[] { '=' }, 2);
                form.Add(Unescape(kv[0]), kv.Length > 1 ? Unescape(kv[1]) : string.Empty);
            }
            return form;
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
                    IResource resource = part.Value as IResource;
                    StringBuilder header = new StringBuilder();
                    header.Append("--").Append(boundary).Append("\r\n");
                    header.Append("Content-Disposition: form-data; name=\"").Append(part.Key).Append('"');
                    byte[] data;
                    if (resource != null)
                    {
                        string fileName = resource.Uri == null ? part.Key : System.IO.Path.GetFileName(resource.Uri.LocalPath);
                        header.Append("; filename=\"").Append(fileName).Append("\"\r\n");
                        header.Append("Content-Type: ").Append(MediaType.APPLICATION_OCTET_STREAM).Append("\r\n");
                        data = ResourceHttpMessageConverter.ReadAll(resource);
                    }
                    else
                    {
                        header.Append("\r\n");
                        data = Encoding.UTF8.GetBytes(Convert.ToString(part.Value));
                    }
                    header.Append("\r\n");
                    byte[] head = Encoding.UTF8.GetBytes(header.ToString());
                    body.Write(head, 0, head.Length);
                    body.Write(data, 0, data.Length);
                    body.Write(Encoding.ASCII.GetBytes("\r\n"), 0, 2);
                }
                byte[] tail = Encoding.ASCII.GetBytes("--" + boundary + "--\r\n");
                body.Write(tail, 0, tail.Length);
                return body.ToArray();
            }
        }

        private static string Unescape(string text)
        {
            return Uri.UnescapeDataString(text.Replace('+', ' '));
        }
    }
}

namespace Spring.Http.Converters.Json
{
    /// <summary>Reads JSON bodies into JSON values (through the mapper) and writes JSON values.</summary>
    public class SpringJsonHttpMessageConverter : AbstractHttpMessageConverter
    {
        private readonly JsonMapper m_mapper;

        public SpringJsonHttpMessageConverter(JsonMapper jsonMapper) : base(MediaType.APPLICATION_JSON)
        {
            m_mapper = jsonMapper;
        }

        protected override bool Supports(Type type)
        {
            return m_mapper.CanDeserialize(type);
        }

        public override bool CanWrite(Type type, MediaType mediaType)
        {
            return typeof(JsonValue).IsAssignableFrom(type) && SupportedMediaTypes.Any(m => m.Includes(mediaType));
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
