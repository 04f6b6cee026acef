// Stand-in service runner: serves the Baidu and Live stand-ins from one folder until the process is stopped.
using System;

namespace CloudServers
{
    public static class Program
    {
        /// <summary>
        /// CloudServers.exe ROOT_FOLDER [PORT]: the Baidu stand-in on PORT, the Live one on PORT+1 (free ports without PORT);
        /// prints each base URL and a refresh token to sign in with.
        /// </summary>
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: CloudServers.exe ROOT_FOLDER [PORT]");
                return 2;
            }
            int port = args.Length > 1 ? int.Parse(args[1]) : 0;
            using (BaiduService service = new BaiduService(args[0], port))
            using (LiveService live = new LiveService(args[0], port == 0 ? 0 : port + 1))
            {
                Console.WriteLine("Baidu stand-in at " + service.BaseUrl);
                Console.WriteLine("refresh token: " + service.IssueRefreshToken());
                Console.WriteLine("Live stand-in at " + live.BaseUrl);
                Console.WriteLine("refresh token: " + live.IssueRefreshToken());
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
            return 0;
        }
    }
}
