// Stand-in for the browser sign-in dialog: follows the authorize URL's redirects without a window and hands back the redirect URL.
using System;
using System.Net;
using System.Windows.Forms;

namespace Ralbezo.DeviceUtility
{
    public delegate void AuthCompletedCallback(Uri result);

    public class AccessTokenForm : IDisposable
    {
        private readonly string m_startUrl;
        private readonly string m_endUrl;
        private readonly AuthCompletedCallback m_callback;

        public AccessTokenForm(string title, string startUrl, string endUrl, AuthCompletedCallback callback)
        {
            m_startUrl = startUrl;
            m_endUrl = endUrl;
            m_callback = callback;
        }

        /// <summary>OK once a redirect reaches the end URL (the callback has it); Cancel where a page would wait for a user.</summary>
        public DialogResult ShowDialog()
        {
            Uri url = new Uri(m_startUrl);
            for (int hop = 0; hop < 10; hop++)
            {
                if (url.ToString().StartsWith(m_endUrl, StringComparison.OrdinalIgnoreCase))
                {
                    m_callback(url);
                    return DialogResult.OK;
                }
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
                request.AllowAutoRedirect = false;
                string location;
                try
                {
                    using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                        location = response.Headers[HttpResponseHeader.Location];
                }
                catch (WebException)
                {
                    return DialogResult.Cancel;
                }
                if (string.IsNullOrEmpty(location))
                    return DialogResult.Cancel;
                url = new Uri(url, location);
            }
            return DialogResult.Cancel;
        }

        public void Dispose()
        {
        }
    }
}
