/*
 * Holds the OAuth login state for the Baidu drive and keeps it in token files. Init creates the
 * service provider and two AuthorizeTokenFile objects, seeding the client file with the client id
 * and secret. LoginBaiduQuietly turns the saved refresh token into an access grant with no user
 * input, while RequestAccessToken shows an AccessTokenForm dialog to obtain a fresh authorization
 * code. Every new grant passes through AccessGrantInfo, which writes the tokens to the host file,
 * and a timer refreshes the grant before it expires. IsAuthorizationRequired and
 * RequireAuthorization are the entry points for the configuration service.
 */
using System;
using System.Runtime.Serialization;
using System.Threading;
using System.Threading.Tasks;
using Common.Logging;
using PelmeTor.Social.Baidu.Connect;
using RalbezoConfiger;
using Ralbezo.DeviceUtility;
using Spring.Social.OAuth2;
using PelmeTor.Social.Baidu.Api;
using System.Windows.Forms;
using System.Collections.Generic;
using Spring.Json;

namespace TelneTo
{
    /// <summary>
    /// Top level configuration driver contract.
    /// </summary>
    [Serializable]
    public class DeviceConfigContract : IDeviceConfigContract, ISerializable, IRefreshTokenHandler
    {
        #region Define

        private static readonly ILog Log = LogManager.GetLogger(typeof(DeviceConfigContract));

        private static string s_redirectUrl = @"http://www.vendor.example";
        private static string s_logoffUrl = @"https://passport.baidu.com?logout&u=http://pan.baidu.com";
        private static string s_clientId = @"YOUR_CLIENT_ID";
        private static string s_clientSecret = @"YOUR_CLIENT_SECRET";
        private static string s_scope = @"basic netdisk";
        private static string s_accessFormTitle = "Baidu Pan";
        internal static string sDriverGUDI = "{9B756E64-F323-4AE1-8E74-A7E124DFF800}";

        #endregion

        #region Private Memember

        /// <summary>
        /// The last grant stored through AccessGrantInfo.
        /// </summary>
        private AccessGrant accesGrant;

        /// <summary>
        /// The host file keeps the access token as TokenValue and the refresh token as TokenSecret,
        /// and LoginBaiduQuietly needs the latter. The client file keeps the client id and secret.
        /// </summary>
        private AuthorizeTokenFile m_TokenHost;
        private AuthorizeTokenFile m_TokenClient;
        /// <summary>
        /// Refresh timer started by LoginBaiduQuietly and disposed by Logoff.
        /// </summary>
        private System.Threading.Timer m_tokenTimer;

        #endregion

        #region Construct

        /// <summary>
        /// Constructs an instance of the driver contract.
        /// </summary>
        public DeviceConfigContract()
        {

        }

        public DeviceConfigContract(string appTokenFilePath, string userTokenFilePath)
        {
            Init(appTokenFilePath, userTokenFilePath);
        }

        /// <summary>
        /// Constructs an instance of the driver contract.
        /// </summary>
        protected DeviceConfigContract(SerializationInfo info, StreamingContext context)
        {
            // Deserialization restores no login state. The object stays unauthorized until Init
            // runs through IsAuthorizationRequired or RequireAuthorization.
            Provider = null;
        }

        #endregion

        #region Public Member

        public string AssemblyGUID
        {
            get { return DeviceConfigContract.sDriverGUDI; }
        }

        /// <summary>
        /// User friendly title for the connection.
        /// </summary>
        public string Description
        {
            get { return "Provide the ability to access Baidu cloud storage"; }
        }

        /// <summary>
        /// Used internally to identify a unique connection.
        /// </summary>
        public string DeviceID
        {
            get { return "Baidu Pan"; }
        }

        /// <summary>
        /// Service segment path separator
        /// </summary>
        public char PathSeparator
        {
            get { return '/'; }
        }

        /// <summary>
        /// Unique identification of this configuration
        /// </summary>
        public string SerialNumber
        {
            get { return "" ; }
        }

        /// <summary>
        /// The driver provider name.
        /// </summary>
        public string DriverProvider 
        { 
            get { return "EvnoTec"; } 
        }

        /// <summary>
        /// The device provider name.
        /// </summary>
        public string DeviceProvider 
        { 
            get { return "Baidu Pan"; } 
        }

        public bool HaveTokenHost
        {
            get
            {
                return (null != m_TokenHost) && (m_TokenHost.HasToken);
            }
        }

        public bool HaveTokenClient
        {
            get
            {
                return (null != m_TokenClient) && (m_TokenClient.HasToken);
            }
        }

        #endregion

        #region 百度授权相关属性
        protected BaiduServiceProvider Provider { get; set; }
        public IBaidu Api 
        {
            get { return Provider.Api; }
        }
        public string UserName 
        { 
            // When authorized, this makes a blocking user-info request on every read; otherwise it
            // returns Anonymous.
            get { return IsAuthorized ? this.Api.UserProfile.GetUserInfo().Result.GetValue<string>("uname") : "Anonymous"; } 
        }

        public bool IsAuthorized 
        {
            get { return (Provider != null && Provider.Api != null && Provider.Api.IsAuthorized);}
        }

        public AccessGrant AccessGrantInfo
        {
            // Writes the access and refresh tokens to the host token file before keeping the
            // grant, so a later quiet login can refresh from disk. This needs m_TokenHost, which
            // Init sets.
            set 
            {
                m_TokenHost.TokenValue = value.AccessToken;
                m_TokenHost.TokenSecret = value.RefreshToken;
                m_TokenHost.WriteTokenFile();

                accesGrant = value;
            }
            get { return accesGrant; }
        }

        /// <summary>
        /// Does nothing if either path is empty. The provider is kept across calls, but both token
        /// files are reopened every time. A client file with no token gets the client id and secret
        /// written to it.
        /// </summary>
        private void Init(string appTokenFilePath, string userTokenFilePath)
        {
            if (string.IsNullOrEmpty(appTokenFilePath) || string.IsNullOrEmpty(userTokenFilePath))
                return;

            if (null == Provider)
            {
                Provider = new BaiduServiceProvider(s_clientId, s_clientSecret, this);
            }

            m_TokenHost = new AuthorizeTokenFile(appTokenFilePath);
            m_TokenClient = new AuthorizeTokenFile(userTokenFilePath);

            if (!m_TokenClient.HasToken)
            {
                m_TokenClient.TokenValue = s_clientId;
                m_TokenClient.TokenSecret = s_clientSecret;
                m_TokenClient.WriteTokenFile();
            }
        }

        /// <summary>
        /// Shows the form modally. result is set only if the form's callback runs before ShowDialog
        /// returns; otherwise null is returned.
        /// </summary>
        private AuthResult GetAuth(string startUrl, string endUrl)
        {
            AuthResult result = null;

            string title = s_accessFormTitle;
            AuthCompletedCallback callback = new AuthCompletedCallback((Uri result1) =>
            {
                result = new AuthResult(result1);
            });
            using (AccessTokenForm tokenForm = new AccessTokenForm(title, startUrl, endUrl, callback))
            {
                tokenForm.ShowDialog();
            }
            return result;
        }
        #endregion


        #region IDeviceConfigContract 成员

        public bool SetConfigInfo(string name, string value)
        {
            // 设备信息，很少使用，暂不考虑
            return true;
        }

        public void ModifyConfigWithDeviceInfo(DeviceConfigService dcs)
        {
            dcs.CreateID("Baidu");
            dcs.CreateSerialNumber("");
        }

        /// <summary>
        /// Passes null to IsAuthorizationRequired, so this succeeds only when already authorized.
        /// It then replaces the dictionary's contents with the user name.
        /// </summary>
        public  bool GetAuthorizedUserInfo( Dictionary<string, string> info)
        {
            if ( info == null)
                return false;

            if (IsAuthorizationRequired(null))
                return false;

            // 接下来设置授权用户信息

            info.Clear();
            info.Add("UserName", this.UserName);

            return true;
        }

        /// <summary>
        /// Returns false when already authorized. Otherwise it tries a quiet login from the token
        /// files named by dcs, and returns true if dcs or either file is missing, a file lacks a
        /// token, or the login fails.
        /// </summary>
        public bool IsAuthorizationRequired(DeviceConfigService dcs)
        {
            // 看看静态授权是否存在
            if (IsAuthorized)
                return false;

            // 授权没有过，看看能否从secretid，从tokenfiles中获取静态授权。
            if (dcs == null ||(null == dcs.GetAuthorizeTokenHost()) || (null == dcs.GetAuthorizeTokenClient()))
                return true;

            Init(dcs.GetAuthorizeTokenHost().Value, dcs.GetAuthorizeTokenClient().Value);

            if (!HaveTokenHost || !HaveTokenClient)
                return true;

            if (!LoginBaiduQuietly())
                return true;

            return false;
        }

        /// <summary>
        /// Always starts a new interactive authorization: it logs off any session, re-initializes
        /// from the token files in dcs and returns the result of RequestAccessToken.
        /// </summary>
        public bool RequireAuthorization(ApplicationAuthID appAut, DeviceConfigService dcs)
        {
            if (this.IsAuthorized)
                Logoff();

            Init(dcs.GetAuthorizeTokenHost().Value, dcs.GetAuthorizeTokenClient().Value);
            return RequestAccessToken();
        }

        /// <summary>
        /// Exchanges the refresh token from the host file for a new grant, saved back through
        /// AccessGrantInfo, and builds the API for the new access token. The timer first fires 100
        /// seconds before expiry and then repeats at that interval, so a grant expiring in 3600 s
        /// refreshes after 3500 s and every 3500 s after that. A missing refresh token or any
        /// failure is logged and gives false.
        /// </summary>
        public bool LoginBaiduQuietly()
        {
            try
            {
                if (string.IsNullOrEmpty(m_TokenHost.TokenSecret))
                {
                    throw new ArgumentNullException(string.Format("{0} have no token info", m_TokenHost.fileName));
                }
                this.AccessGrantInfo = Provider.OAuthOperations.RefreshAccessAsync(m_TokenHost.TokenSecret, s_scope, null).Result;
                Provider.GetApi(AccessGrantInfo.AccessToken);

                TimeSpan delataTime = AccessGrantInfo.ExpireTime.Value - DateTime.UtcNow;
                delataTime -= TimeSpan.FromSeconds(100);

                m_tokenTimer = new System.Threading.Timer((object o) =>
                {
                    try
                    {
                        AccessGrantInfo =Provider.OAuthOperations.RefreshAccessAsync(m_TokenHost.TokenSecret, s_scope, null).Result;
                        Provider.GetApi(AccessGrantInfo.AccessToken);
                    }
                    catch (Exception ex)
                    {
                        Log.Error(ex);
                    }
                }, null, delataTime, delataTime);

            }
            catch (Exception e)
            {
                Log.Error(e);
                return false;
            }
            return Provider.Api != null;
        }

        /// <summary>
        /// Deletes the host token file first, then sends the user through the authorize URL built
        /// with the redirect URL and scope. The code from the redirect is exchanged for a grant,
        /// which AccessGrantInfo saves. After the form closes, a WebBrowser navigates to the logoff
        /// URL, and a failure there is only logged. Returns false if the form yields no result or
        /// any other step throws.
        /// </summary>
        public bool RequestAccessToken()
        {
            try
            {
                m_TokenHost.Delete();
                OAuth2Parameters param = new OAuth2Parameters()
                {
                    RedirectUrl = s_redirectUrl,
                    Scope = s_scope
                };
                string url = Provider.OAuthOperations.BuildAuthorizeUrl(GrantType.AuthorizationCode, param);
                AuthResult result = GetAuth(url, s_redirectUrl);
                if (result == null)
                    return false;
                try{
                    WebBrowser browser = new WebBrowser();
                    browser .Navigate(PelmeTor.BaiduUtility.GetServiceUrl(s_logoffUrl));
                }
                catch(Exception ee){Log.Error(ee);}

                string code = result.AuthorizeCode;
                AccessGrantInfo = Provider.OAuthOperations.ExchangeForAccessAsync(code, s_redirectUrl, null).Result;
                Provider.GetApi(AccessGrantInfo.AccessToken);
            }
            catch (Exception e)
            {
                Log.Error(e);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns early unless both token files hold tokens and the session is authorized.
        /// Otherwise it stops the refresh timer and drops the provider and both token files, so
        /// IsAuthorized becomes false and Init must run before the next login.
        /// </summary>
        public void Logoff()
        {
            if (!HaveTokenHost || !HaveTokenClient || !IsAuthorized)
                return;
            if (null != m_tokenTimer)
            {
                m_tokenTimer.Dispose();
                m_tokenTimer = null;
            }
            Provider = null;
            m_TokenHost = null;
            m_TokenClient = null;
        }

        /// <summary>
        /// Refreshes the grant on a worker task from the stored refresh token and rebuilds the API.
        /// Exceptions surface on the returned task.
        /// </summary>
        public Task OnTokenExpired()
        {
            return Task.Factory.StartNew(() => 
            {
                AccessGrantInfo = Provider.OAuthOperations.RefreshAccessAsync(m_TokenHost.TokenSecret, s_scope, null).Result;
                Provider.GetApi(AccessGrantInfo.AccessToken);
            });
        }

        #endregion

        #region ISerializable Members

        /// <summary>
        /// Provide a method that help to serialize the config data.
        /// </summary>
        /// <param name="info">Serizlization info data</param>
        /// <param name="context">Serialization context data</param>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Only the two provider names are serialized; tokens and login state are not.
            info.AddValue("DriverProvider", DriverProvider);
            info.AddValue("DeviceProvider", DeviceProvider);
        }

        public Task<Dictionary<string, string>> GetAuthorizedUserInfoSync()
        {
            return null;
        }
        #endregion
    }

}
