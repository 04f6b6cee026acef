// Stand-in for Spring.NET's Spring.Rest.Client: a RestTemplate issuing real HTTP requests, its error handler and exceptions.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Spring.Http;
using Spring.Http.Client;
using Spring.Http.Converters;
using Spring.Rest.Client.Support;

namespace Spring.Rest.Client
{
    public class RestClientException : Exception
    {
        public RestClientException(string message) : base(message) { }
    }

    public class HttpResponseException : RestClientException
    {
        public HttpResponseException(Uri requestUri, HttpMethod requestMethod, HttpStatusCode statusCode, string statusDescription, string body)
            : base(string.Format("{0} request for '{1}' resulted in {2:D} - {3}: {4}", requestMethod, requestUri, statusCode, statusDescription, body))
        {
        }
    }

    public class HttpClientErrorException : HttpResponseException
    {
        public HttpClientErrorException(Uri requestUri, HttpMethod requestMethod, HttpStatusCode statusCode, string statusDescription, string body)
            : base(requestUri, requestMethod, statusCode, statusDescription, body) { }
    }

    public class HttpServerErrorException : HttpResponseException
    {
        public HttpServerErrorException(Uri requestUri, HttpMethod requestMethod, HttpStatusCode statusCode, string statusDescription, string body)
            : base(requestUri, requestMethod, statusCode, statusDescription, body) { }
    }

    public interface IResponseErrorHandler
    {
        bool HasError(Uri requestUri, HttpMethod requestMethod, IClientHttpResponse response);

        void HandleError(Uri requestUri, HttpMethod requestMethod, IClientHttpResponse response);
    }

    public class RestTemplate
    {
        public RestTemplate()
        {
            MessageConverters = new List<IHttpMessageConverter>
            {
                new ByteArrayHttpMessageConverter(),
                new StringHttpMessageConverter(),
                new FormHttpMessageConverter(),
                new ResourceHttpMessageConverter()
            };
            RequestInterceptors = new List<IClientHttpRequestInterceptor>();
            ErrorHandler = new DefaultResponseErrorHandler();
        }

        /// <summary>Base of relative request URLs.</summary>
        public Uri BaseAddress { get; set; }

        public IResponseErrorHandler ErrorHandler { get; set; }

        public IList<IHttpMessageConverter> MessageConverters { get; set; }

        public IList<IClientHttpRequestInterceptor> RequestInterceptors { get; private set; }

        public T GetForObject<T>(Uri url) where T : class
        {
            return Exchange<T>(url, HttpMethod.GET, new HttpEntity(null)).Body;
        }

        public T PostForObject<T>(Uri url, object request) where T : class
        {
            return Exchange<T>(url, HttpMethod.POST, new HttpEntity(request)).Body;
        }

        public virtual Task<T> GetForObjectAsync<T>(Uri url) where T : class
        {
            return Task.Factory.StartNew(() => GetForObject<T>(url));
        }

        public virtual Task<T> PostForObjectAsync<T>(Uri url, object request) where T : class
        {
            return Task.Factory.StartNew(() => PostForObject<T>(url, request));
        }

        public Task<T> PostForObjectAsync<T>(string url, object request) where T : class
        {
            return PostForObjectAsync<T>(new Uri(url, UriKind.RelativeOrAbsolute), request);
        }

        /// <summary>Any method, with the entity's headers and body; the answer's body read as T.</summary>
        public Task<HttpResponseMessage<T>> ExchangeAsync<T>(Uri url, HttpMethod method, HttpEntity requestEntity, CancellationToken cancellationToken) where T : class
        {
            return Task.Factory.StartNew(() => Exchange<T>(url, method, requestEntity), cancellationToken);
        }

        /// <summary>
        /// Spring.NET's RestTemplate creates each request through its RequestFactory property; this
        /// stub has no such property and always builds an HttpWebRequest itself, running the
        /// interceptors, the headers and the body writer directly on it.
        /// </summary>
        private HttpResponseMessage<T> Exchange<T>(Uri url, HttpMethod method, HttpEntity entity) where T : class
        {
            if (!url.IsAbsoluteUri)
                url = new Uri(BaseAddress, url);

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = method.ToString();
            foreach (IClientHttpRequestInterceptor interceptor in RequestInterceptors)
                interceptor.BeforeExecute(request);
            foreach (string name in entity.Headers)
                SetHeader(request, name, entity.Headers[name]);
            object body = entity.Body;

            if (body != null)
            {
                IHttpMessageConverter writer = MessageConverters.FirstOrDefault(c => c.CanWrite(body.GetType(), null));
                if (writer == null)
                    throw new RestClientException(string.Format("No message converter can write {0}.", body.GetType()));
                writer.Write(body, request);
            }
            else if (method == HttpMethod.POST)
            {
                request.ContentLength = 0;
            }

            IClientHttpResponse response;
            try
            {
                using (HttpWebResponse webResponse = (HttpWebResponse)request.GetResponse())
                    response = new ClientHttpResponse(webResponse);
            }
            catch (WebException e)
            {
                if (!(e.Response is HttpWebResponse))
                    throw;
                using (HttpWebResponse webResponse = (HttpWebResponse)e.Response)
                    response = new ClientHttpResponse(webResponse);
            }

            if (ErrorHandler != null && ErrorHandler.HasError(url, method, response))
                ErrorHandler.HandleError(url, method, response);

            using (Stream check = response.Body)
            {
                if (check.Length == 0)
                    return new HttpResponseMessage<T>(null);
            }
            MediaType contentType = MediaType.Parse(response.ContentType);
            IHttpMessageConverter reader = MessageConverters.FirstOrDefault(c => c.CanRead(typeof(T), contentType));
            if (reader == null)
                throw new RestClientException(string.Format("No message converter can read {0} from '{1}'.", typeof(T), contentType));
            return new HttpResponseMessage<T>((T)reader.Read(typeof(T), response));
        }

        private static void SetHeader(HttpWebRequest request, string name, string value)
        {
            // HttpWebRequest takes the Range header ("bytes=first-last") only through AddRange
            if (name.Equals("Range", StringComparison.OrdinalIgnoreCase))
            {
                string[] range = value.Substring(value.IndexOf('=') + 1).Split('-');
                request.AddRange(long.Parse(range[0]), long.Parse(range[1]));
            }
            else
                request.Headers[name] = value;
        }
    }
}

namespace Spring.Rest.Client.Support
{
    /// <summary>Treats 4xx and 5xx answers as errors and throws them.</summary>
    public class DefaultResponseErrorHandler : IResponseErrorHandler
    {
        public virtual bool HasError(Uri requestUri, HttpMethod requestMethod, IClientHttpResponse response)
        {
            int code = (int)response.StatusCode;
            return code >= 400 && code < 600;
        }

        public virtual void HandleError(Uri requestUri, HttpMethod requestMethod, IClientHttpResponse response)
        {
            string body;
            using (StreamReader reader = new StreamReader(response.Body, Encoding.UTF8))
                body = reader.ReadToEnd();
            if ((int)response.StatusCode < 500)
                throw new HttpClientErrorException(requestUri, requestMethod, response.StatusCode, response.StatusDescription, body);
            throw new HttpServerErrorException(requestUri, requestMethod, response.StatusCode, response.StatusDescription, body);
        }
    }
}
