/*
 * Holds shared constants (an app root path, the '/' separator as both char and string, and a set
 * of key strings) plus two static helpers. GetServiceUrl moves an absolute address onto a
 * configured base URL when one is set, and GetDateTime turns seconds after the Unix epoch into
 * local time. The base URL field is read from configuration during type initialisation and, not
 * being readonly, can be replaced at run time.
 */
using System;
using System.Linq;

namespace PelmeTor
{
    public static class BaiduUtility
    {
        public static readonly string s_sAppRoot = "/apps/ZALDELIX Touch";
        public static readonly char s_cPathSeperator = '/';
        public static readonly string s_sPathSeperator = "/";

        public static readonly string s_sList = "list";
        public static readonly string s_sExtra = "extra";

        public static readonly string s_sFileId = "fs_id";
        public static readonly string s_sFilePath = "path";
        public static readonly string s_sFileSize = "size";
        public static readonly string s_sFileCreateTime = "ctime";
        public static readonly string s_sFileModifyTime = "mtime";
        public static readonly string s_sFileMD5 = "md5";
        public static readonly string s_sFileBlockList = "block_list";

        public static readonly string s_sIsDirectory = "isdir";
        public static readonly string s_sIsDelete = "isdelete";
        public static readonly string s_sHasSubDir = "ifhassubdir";

        public static readonly string s_sCursor = "cursor";

        public static readonly string s_sScopeFile = "file";
        public static readonly string s_sScopeQuota = "quota";

        public static readonly string s_sAccessToken = "access_token";

        public static readonly string s_sMethod = "method";

        public static readonly string s_sParam = "param";

        public static readonly string s_sOnDup = "ondup";

        public static readonly string s_sType = "type";

        public static readonly string s_sBy = "by";
        public static readonly string s_sOrder = "order";
        public static readonly string s_sLimit = "limit";

        public static readonly string s_sFrom = "from";
        public static readonly string s_sTo = "to";

        public static readonly string s_sKeyword = "wd";
        public static readonly string s_sRecursive = "re";

        /// <summary>
        /// Base URL (http allowed) that takes the place of the Baidu hosts in every service address;
        /// empty: the addresses stay as written. Read from the appSettings key "BaiduServiceBaseUrl".
        /// </summary>
        public static string s_sServiceBaseUrl = System.Configuration.ConfigurationManager.AppSettings["BaiduServiceBaseUrl"];

        public static string GetServiceUrl(string url)
        {
            if (string.IsNullOrEmpty(s_sServiceBaseUrl)) return url;
            return new Uri(new Uri(s_sServiceBaseUrl), new Uri(url).PathAndQuery).ToString();
        }

        public static DateTime GetDateTime(int second)
        {
            // Adds the seconds to midnight at the epoch, then adds the local zone's UTC offset for
            // that instant; 86400 in a UTC+8 zone gives one day plus 8 hours after the epoch, with
            // Kind Unspecified.
            DateTime baseTime = new DateTime(1970, 1, 1) + new TimeSpan(0, 0, second);

            TimeZone timeZone = TimeZone.CurrentTimeZone;
            TimeSpan tSpan = timeZone.GetUtcOffset(baseTime );

            return baseTime + tSpan;
        }
    }
}
