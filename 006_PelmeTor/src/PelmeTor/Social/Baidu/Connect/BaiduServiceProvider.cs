using PelmeTor.Social.Baidu.Api;
using PelmeTor.Social.Baidu.Api.Impl;
using Spring.Social.OAuth2;
using Ralbezo.DeviceUtility;

namespace PelmeTor.Social.Baidu.Connect
{
    /// <summary>   Classes responsible for service provider generic type: IBaidu. </summary>
    public class BaiduServiceProvider : AbstractOAuth2ServiceProvider<IBaidu>
    {
        private IRefreshTokenHandler _handler;
        private string _accessToken;
        
        /// <summary>   Gets or sets the API. </summary>
        /// <value> The API. </value>
        public BaiduTemplate Api { get; private set; }
        
        /// <summary>   Construct a Generic Baidu Service Provider. </summary>
        public BaiduServiceProvider(string clientId, string clientSecret,IRefreshTokenHandler handler)
            : base(new OAuth2Template(clientId, clientSecret, BaiduUtility.GetServiceUrl("https://openapi.baidu.com/oauth/2.0/authorize"), BaiduUtility.GetServiceUrl("https://openapi.baidu.com/oauth/2.0/token")))
        {
            _handler = handler;
            Api = null;
        }

        /// <summary>   Gets the API. </summary>
        /// <param name="accessToken">  The access token. </param>
        /// <returns>   The API. </returns>
        public override IBaidu GetApi(string accessToken)
        {
            if (Api == null || _accessToken != accessToken)
            {
                Api = new BaiduTemplate(accessToken);
                _accessToken = accessToken;
            }
            return Api;
        }
    }

}
