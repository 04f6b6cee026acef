// Stand-in service runner: serves the Baidu stand-in from a folder until the process is stopped.
using System;

namespace CloudServers
{
    public static class Program
    {
        /// <summary>CloudServers.exe ROOT_FOLDER [PORT]: prints the base URL and a refresh token to sign in with.</summary>
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: CloudServers.exe ROOT_FOLDER [PORT]");
                return 2;
            }
            using (BaiduService service = new BaiduService(args[0], args.Length > 1 ? int.Parse(args[1]) : 0))
            {
                Console.WriteLine("Baidu stand-in at " + service.BaseUrl);
                Console.WriteLine("refresh token: " + service.IssueRefreshToken());
                System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
            return 0;
        }
    }
}
