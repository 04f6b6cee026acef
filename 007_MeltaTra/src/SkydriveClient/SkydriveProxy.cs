using System;
using System.Threading;
using Common.Logging;
using Ralbezo.DeviceUtility;
using Spring.Social.OAuth2;
using Spring.Social.Skydrive.Api;
using Spring.Social.Skydrive.Api.Impl;

namespace SkydriveClient
{
    /// <summary>
    /// The Skydrive device's access to the Live service: the host token file (access and refresh token),
    /// the client token file, and a quiet sign-in with the stored refresh token that renews itself before the token runs out.
    /// </summary>
    public class SkydriveProxy
    {
        #region Define

        private static readonly ILog Log = LogManager.GetLogger(typeof(SkydriveProxy));

        private static string s_authorizeUrl = @"https://login.live.com/oauth20_authorize.srf";
        private static string s_tokenUrl = @"https://login.live.com/oauth20_token.srf";
        private static string s_clientId = @"YOUR_CLIENT_ID";
        private static string s_clientSecret = @"YOUR_CLIENT_SECRET";
        private static string s_scope = @"wl.signin wl.offline_access wl.skydrive_update";

        public static readonly char PathSeperator = '/';

        #endregion

        private readonly OAuth2Template m_oauth;
        private AuthorizeTokenFile m_TokenHost;
        private AuthorizeTokenFile m_TokenClient;
        private Timer m_tokenTimer;

        /// <summary>Reads the token files; an empty client token file gets the application's client id and secret.</summary>
        public SkydriveProxy(object owner, string appTokenFilePath, string userTokenFilePath)
        {
            m_oauth = new OAuth2Template(s_clientId, s_clientSecret,
                SkydriveTemplate.GetServiceUrl(s_authorizeUrl), SkydriveTemplate.GetServiceUrl(s_tokenUrl));

            if (string.IsNullOrEmpty(appTokenFilePath) || string.IsNullOrEmpty(userTokenFilePath))
                return;

            m_TokenHost = new AuthorizeTokenFile(appTokenFilePath);
            m_TokenClient = new AuthorizeTokenFile(userTokenFilePath);

            if (!m_TokenClient.HasToken)
            {
                m_TokenClient.TokenValue = s_clientId;
                m_TokenClient.TokenSecret = s_clientSecret;
                m_TokenClient.WriteTokenFile();
            }
        }

        public ISkydrive ApiClient { get; private set; }

        public bool IsAuthorized
        {
            get { return ApiClient != null && ApiClient.IsAuthorized; }
        }

        public bool HaveTokenHost
        {
            get { return (null != m_TokenHost) && (m_TokenHost.HasToken); }
        }

        public bool HaveTokenClient
        {
            get { return (null != m_TokenClient) && (m_TokenClient.HasToken); }
        }

        /// <summary>Signs in with the refresh token of the host token file and stores the tokens the service gives back.</summary>
        public bool LoginSkydriveQuietly()
        {
            try
            {
                AccessGrant grant = m_oauth.RefreshAccessAsync(m_TokenHost.TokenSecret, s_scope, null).Result;
                m_TokenHost.TokenValue = grant.AccessToken;
                m_TokenHost.TokenSecret = grant.RefreshToken ?? m_TokenHost.TokenSecret;
                m_TokenHost.WriteTokenFile();
                ApiClient = new SkydriveTemplate(grant.AccessToken);

                if (grant.ExpireTime.HasValue)
                {
                    TimeSpan renew = grant.ExpireTime.Value - DateTime.UtcNow - TimeSpan.FromSeconds(100);
                    if (m_tokenTimer != null)
                        m_tokenTimer.Dispose();
                    m_tokenTimer = new Timer(o => LoginSkydriveQuietly(), null,
                        renew > TimeSpan.Zero ? renew : TimeSpan.Zero, Timeout.InfiniteTimeSpan);
                }
            }
            catch (Exception e)
            {
                Log.Error(e);
                return false;
            }
            return true;
        }
    }
}
