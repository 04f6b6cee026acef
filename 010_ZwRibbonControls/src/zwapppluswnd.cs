/*
 * Window that opens a page for an app group or app entry in a separate browser window. Setting
 * data picks two addresses based on the item's type: a remote one (the group's tid or the entry's
 * sid) and a local HTML file built from the folder part of the item's localPath. NavigateByIE then
 * chooses the local page when the current version string is zh-CN, when no connection is reported,
 * when the probe host fails a ping or when an exception is thrown, and the remote one when the
 * ping succeeds. Set data before calling NavigateByIE, since both addresses start empty and an
 * empty remote address makes it do nothing.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Effects;
using System.Windows.Navigation;
using System.Windows.Forms;
using System.Net.NetworkInformation;
using ZwRibbonBase;
using GarreBex;

namespace ZwRibbonControls
{
	/// <summary>
	/// Interaction logic for ZwAppPlusWnd.xaml
	/// </summary>
	public partial class ZwAppPlusWnd : Window
	{
		private const int INTERNET_CONNECTION_MODEM = 0x01;
		private const int INTERNET_CONNECTION_LAN = 0x02;

		private object m_data;
		public object data
		{
			get
			{
				return m_data;
			}
			set
			{
				m_data = value;
				if (m_data is ZwAppGroup)
				{
					m_path = GetLocalPath((m_data as ZwAppGroup).localPath);
					m_sUri = (m_data as ZwAppGroup).tid;
					// For a group the local page is <folder>\AppPath\<Name>.html, while for an
					// entry it sits one level deeper, under its parent group's Name.
					m_sLocalUri = "file:///" + m_path + "\\AppPath\\" + (m_data as ZwAppGroup).Name + ".html";
				}
				else if (m_data is ZwAppData)
				{
					m_path = GetLocalPath((m_data as ZwAppData).localPath);
					m_sUri = (m_data as ZwAppData).sid;
					ZwAppGroup ag = (m_data as ZwAppData).m_parent as ZwAppGroup;
					m_sLocalUri = string.Format(@"file:///{0}\AppPath\{1}\{2}.html", m_path, ag.Name, (m_data as ZwAppData).Name);
				}
			}
		}
		private string m_path;
		/// <summary>
		/// Drops the last backslash and everything after it, so C:\Apps\tool.dll gives C:\Apps.
		/// </summary>
		private string GetLocalPath(string sPath)
		{
			int nIndex = sPath.LastIndexOf("\\");
			string sRet = sPath.Substring(0, nIndex);
			return sRet;
		}
		public ZwAppPlusWnd()
		{
			InitializeComponent();
			this.Title = "AppBrowser";
		}

		string m_sUri = string.Empty;
		string m_sLocalUri = string.Empty;
		private void BrApp_Navigated(object sender, NavigationEventArgs e)
		{
		}

		private static bool PingAddress(string strAdd)
		{
			bool bSucc = false;
			Ping myPing = new Ping();
			try
			{
				// Waits up to 3000 ms, and any status other than Success, or any thrown error,
				// counts as unreachable.
				PingReply reply = myPing.Send(strAdd, 3000);
				if (reply.Status == IPStatus.TimedOut)
					bSucc = false;
				if (reply.Status == IPStatus.Success)
					bSucc = true;
				else
					bSucc = false;
			}
			catch
			{
				bSucc = false;
			}
			return bSucc;
		}
		public void NavigateByIE()
		{
			if (!string.IsNullOrEmpty(m_sUri))
			{
				System.Windows.Forms.WebBrowser wb = new System.Windows.Forms.WebBrowser();
				try
				{
					string strLanVersion = CuiRibbon.wrapperObj.getCurrentVersion();
					if (!string.IsNullOrEmpty(strLanVersion)
						&& string.Compare(strLanVersion, "zh-CN", true) == 0)
					{
						wb.Navigate(m_sLocalUri, true);
					}
					else
					{
						int dwFlag = 0;
						if (Win32.InternetGetConnectedState(out dwFlag, 0))
						{
							if (((dwFlag & INTERNET_CONNECTION_MODEM) != 0) || ((dwFlag & INTERNET_CONNECTION_LAN) != 0))
							{
								if (PingAddress("www.software-vendor.example"))
								{
									wb.Navigate(m_sUri, true);
								}
								else
								{
									wb.Navigate(m_sLocalUri, true);

								}
							}
						}
						else
						{
							wb.Navigate(m_sLocalUri, true);

						}
					}
				}
				catch (Exception)
				{
					wb.Navigate(m_sLocalUri);
				}
			}
		}
	}
}
