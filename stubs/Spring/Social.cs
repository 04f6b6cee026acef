// Stand-in for Spring.NET Social: the API binding and the OAuth 2 client (authorize URL, code and refresh-token grants).
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Net;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Threading.Tasks;
using Spring.Http.Client;
using Spring.Http.Converters;
using Spring.Http.Converters.Json;
using Spring.Json;
using Spring.Rest.Client;

namespace Spring.Social
{
    public interface IApiBinding
    {
        bool IsAuthorized { get; }
    }
}

namespace Spring.Social.OAuth2
{
    /// <summary>Base of an API bound to one access token: the RestTemplate it configures sends the token as a Bearer header.</summary>
    public abstract class AbstractOAuth2ApiBinding : IApiBinding
    {
        private readonly string m_accessToken;

        protected AbstractOAuth2ApiBinding(string accessToken)
        {
            m_accessToken = accessToken;
            RestTemplate restTemplate = new RestTemplate();
            if (accessToken != null)
                restTemplate.RequestInterceptors.Add(new HeaderInterceptor("Authorization", "Bearer " + accessToken));
            // Spring.NET's binding also sets the template's MessageConverters to
            // GetMessageConverters() before ConfigureRestTemplate. This stub never calls
            // GetMessageConverters, so the template keeps the four converters that RestTemplate's
            // constructor adds.
            ConfigureRestTemplate(restTemplate);
            RestTemplate = restTemplate;
        }

        public bool IsAuthorized { get { return m_accessToken != null; } }

        /// <summary>The RestTemplate bound to the access token.</summary>
        public RestTemplate RestTemplate { get; private set; }

        protected virtual void ConfigureRestTemplate(RestTemplate restTemplate)
        {
        }

        protected virtual IList<IHttpMessageConverter> GetMessageConverters()
        {
            return new List<IHttpMessageConverter> { new StringHttpMessageConverter(), new FormHttpMessageConverter() };
        }
    }

    public abstract class AbstractOAuth2ServiceProvider<T> where T : IApiBinding
    {
        protected AbstractOAuth2ServiceProvider(IOAuth2Operations oauth2Operations)
        {
            OAuthOperations = oauth2Operations;
        }

        public IOAuth2Operations OAuthOperations { get; private set; }

        public abstract T GetApi(string accessToken);
    }

    public enum GrantType
    {
        AuthorizationCode
    }

    /// <summary>Extra parameters of the authorize URL.</summary>
    public class OAuth2Parameters : NameValueCollection
    {
        public string RedirectUrl
        {
            get { return this["redirect_uri"]; }
            set { this["redirect_uri"] = value; }
        }

        public string Scope
        {
            get { return this["scope"]; }
            set { this["scope"] = value; }
        }
    }

    public class AccessGrant
    {
        public AccessGrant(string accessToken, string refreshToken, int? expiresIn)
        {
            AccessToken = accessToken;
            RefreshToken = refreshToken;
            ExpireTime = expiresIn.HasValue ? DateTime.UtcNow.AddSeconds(expiresIn.Value) : (DateTime?)null;
        }

        public string AccessToken { get; private set; }

        public string RefreshToken { get; private set; }

        /// <summary>UTC time the access token expires, if the server told.</summary>
        public DateTime? ExpireTime { get; private set; }
    }

    public interface IOAuth2Operations
    {
        string BuildAuthorizeUrl(GrantType grantType, OAuth2Parameters parameters);

        Task<AccessGrant> ExchangeForAccessAsync(string authorizationCode, string redirectUri, NameValueCollection additionalParameters);

        Task<AccessGrant> RefreshAccessAsync(string refreshToken, string scope, NameValueCollection additionalParameters);
    }

    /// <summary>OAuth 2 client: the client credentials go as HTTP Basic authentication to the token URL.</summary>
    public class OAuth2Template : IOAuth2Operations
    {
        private readonly string m_clientId;
        private readonly string m_authorizeUrl;
        private readonly string m_accessTokenUrl;
        private readonly RestTemplate m_restTemplate = new RestTemplate();

        public OAuth2Template(string clientId, string clientSecret, string authorizeUrl, string accessTokenUrl)
        {
            m_clientId = clientId;
            m_authorizeUrl = authorizeUrl;
            m_accessTokenUrl = accessTokenUrl;
            string credentials = Convert.ToBase64String(Encoding.UTF8.GetBytes(clientId + ":" + clientSecret));
            m_restTemplate.RequestInterceptors.Add(new HeaderInterceptor("Authorization", "Basic " + credentials));
            m_restTemplate.MessageConverters = new List<IHttpMessageConverter> { new FormHttpMessageConverter(), new SpringJsonHttpMessageConverter(new JsonMapper()) };
        }

        /// <summary>
        /// The grant type is ignored and response_type is always code. This stub's GrantType has
        /// only AuthorizationCode, while Spring.NET's also has an implicit grant.
        /// </summary>
        public string BuildAuthorizeUrl(GrantType grantType, OAuth2Parameters parameters)
        {
            StringBuilder url = new StringBuilder(m_authorizeUrl);
            url.Append(m_authorizeUrl.Contains("?") ? '&' : '?');
            url.Append("client_id=").Append(Uri.EscapeDataString(m_clientId)).Append("&response_type=code");
            if (parameters != null)
            {
                foreach (string key in parameters)
                    foreach (string value in parameters.GetValues(key) ?? new string[0])
                        url.Append('&').Append(Uri.EscapeDataString(key)).Append('=').Append(Uri.EscapeDataString(value ?? string.Empty));
            }
            return url.ToString();
        }

        public Task<AccessGrant> ExchangeForAccessAsync(string authorizationCode, string redirectUri, NameValueCollection additionalParameters)
        {
            NameValueCollection form = new NameValueCollection();
            form.Add("code", authorizationCode);
            form.Add("redirect_uri", redirectUri);
            form.Add("grant_type", "authorization_code");
            return PostForAccessGrantAsync(form, additionalParameters);
        }

        public Task<AccessGrant> RefreshAccessAsync(string refreshToken, string scope, NameValueCollection additionalParameters)
        {
            NameValueCollection form = new NameValueCollection();
            form.Add("refresh_token", refreshToken);
            if (scope != null)
                form.Add("scope", scope);
            form.Add("grant_type", "refresh_token");
            return PostForAccessGrantAsync(form, additionalParameters);
        }

        private Task<AccessGrant> PostForAccessGrantAsync(NameValueCollection form, NameValueCollection additionalParameters)
        {
            if (additionalParameters != null)
                form.Add(additionalParameters);
            return m_restTemplate.PostForObjectAsync<JsonValue>(m_accessTokenUrl, form).ContinueWith(task =>
            {
                if (task.IsFaulted)
                    ExceptionDispatchInfo.Capture(task.Exception.InnerException).Throw();
                JsonValue result = task.Result;
                return new AccessGrant(result.GetValue<string>("access_token"),
                    result.ContainsName("refresh_token") ? result.GetValue<string>("refresh_token") : null,
                    result.ContainsName("expires_in") ? result.GetValue<int?>("expires_in") : null);
            }, TaskContinuationOptions.ExecuteSynchronously);
        }
    }

    internal class HeaderInterceptor : IClientHttpRequestInterceptor
    {
        private readonly string m_name;
        private readonly string m_value;

        public HeaderInterceptor(string name, string value)
        {
            m_name = name;
            m_value = value;
        }

        public void BeforeExecute(HttpWebRequest request)
        {
            request.Headers[m_name] = m_value;
        }
    }
}
