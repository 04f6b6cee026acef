using System;
using System.IO;
using System.Linq;
using System.Net.NetworkInformation;

namespace ZwRibbonBase
{
    /// <summary>
    /// System helpers of the ribbon: the error log and the connection state.
    /// </summary>
    public static class Win32
    {
        private const int INTERNET_CONNECTION_MODEM = 0x01;
        private const int INTERNET_CONNECTION_LAN = 0x02;

        /// <summary>the ribbon's log file, in the temporary folder</summary>
        private static readonly string LogFile = Path.Combine(Path.GetTempPath(), "ZwRibbon.log");

        /// <summary>
        /// Appends the first nLength characters of sText to the log file, with the time.
        /// </summary>
        public static void WriteLogFile(string sText, int nLength)
        {
            if (string.IsNullOrEmpty(sText))
                return;
            if (nLength >= 0 && nLength < sText.Length)
                sText = sText.Substring(0, nLength);
            File.AppendAllText(LogFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + sText + Environment.NewLine);
        }

        /// <summary>
        /// True when a network connection is up; dwFlag tells its kind (INTERNET_CONNECTION_LAN or _MODEM).
        /// </summary>
        public static bool InternetGetConnectedState(out int dwFlag, int dwReserved)
        {
            dwFlag = 0;
            NetworkInterface[] up = NetworkInterface.GetAllNetworkInterfaces()
                .Where(n => n.OperationalStatus == OperationalStatus.Up
                    && n.NetworkInterfaceType != NetworkInterfaceType.Loopback
                    && n.NetworkInterfaceType != NetworkInterfaceType.Tunnel)
                .ToArray();
            if (up.Length == 0)
                return false;
            dwFlag = up.Any(n => n.NetworkInterfaceType == NetworkInterfaceType.Ppp) && !up.Any(n => n.NetworkInterfaceType != NetworkInterfaceType.Ppp)
                ? INTERNET_CONNECTION_MODEM : INTERNET_CONNECTION_LAN;
            return true;
        }
    }
}
