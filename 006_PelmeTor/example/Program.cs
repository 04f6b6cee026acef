/*
 * Runs two storage devices through the same end-to-end scenario. It starts a local BaiduService on
 * a fresh temporary folder (unless a base URL argument is given) and a local LiveService, and
 * points BaiduUtility and SkydriveTemplate at them through their static base-URL fields. After
 * signing in through the device config contract, it builds each device from one shared
 * ConfigSection and passes it to Run. Run connects, writes and reads back a file, prints the tree,
 * waits for a file written straight into the service's folder to be reported, then deletes its
 * files. The finally block disposes the services and removes the whole work folder whatever the
 * outcome.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;
using CloudServers;
using Ralbezo.DeviceUtility;
using RalbezoConfiger;
using RalbezoCore;
using RalbezoCore.Device;
using RalbezoCore.File;
using Spring.Social.Skydrive.Api.Impl;

namespace PelmeTor.Example
{
    /// <summary>
    /// The device manager's part for one Baidu device: sign in once (the config tool's step), create the device
    /// through LorraRen.Factory from a configuration section, connect, list, write, read back, pulse, delete.
    /// Then the same steps for a Skydrive device made through MeltaTra.Factory, against a local Live service
    /// (signed in earlier: its host token file holds a refresh token of that service).
    /// Usage: PelmeTor.Example.exe [SERVICE_BASE_URL]; without one it serves a temporary folder itself (Baidu).
    /// </summary>
    public static class Program
    {
        /// <summary>
        /// Answers the factory's lookups. An absent key gives null instead of the exception the
        /// Dictionary indexer would throw.
        /// </summary>
        private class ConfigSection : Dictionary<string, string>, IConfigSectionProtocol
        {
            public string GetValue(string name)
            {
                string value;
                return TryGetValue(name, out value) ? value : null;
            }
        }

        public static int Main(string[] args)
        {
            // A new GUID per run keeps separate runs from sharing token files or served folders.
            string work = Path.Combine(Path.GetTempPath(), "pelmetor-example-" + Guid.NewGuid().ToString("N"));
            // With an argument, no local BaiduService starts and service stays null; later uses
            // test for that.
            BaiduService service = args.Length > 0 ? null : new BaiduService(Path.Combine(work, "served"));
            LiveService live = new LiveService(Path.Combine(work, "live"));
            BaiduUtility.s_sServiceBaseUrl = args.Length > 0 ? args[0] : service.BaseUrl;
            // Both static fields must be set before any device is created, because SkydriveProxy
            // resolves the Live sign-in addresses through GetServiceUrl in its constructor.
            SkydriveTemplate.ServiceBaseUrl = live.BaseUrl;
            Console.WriteLine("service: " + BaiduUtility.s_sServiceBaseUrl);
            try
            {
                string appToken = Path.Combine(work, "baidu.host.token");
                string userToken = Path.Combine(work, "baidu.client.token");
                IDeviceConfigContract contract = new TelneTo.DeviceConfigContract();
                // The Baidu section below names the same two token paths this sign-in was given.
                if (!contract.RequireAuthorization(new ApplicationAuthID(), new DeviceConfigService(appToken, userToken)))
                {
                    Console.WriteLine("sign-in failed");
                    return 1;
                }

                ConfigSection section = new ConfigSection
                {
                    { "id", "baidu-1" }, { "name", "Baidu Pan" }, { "path", "/apps/example" }, { "exts", "txt;dwg" },
                    { "bCanWrite", "true" }, { "bSyncDelete", "true" },
                    { "appTokenFilePath", appToken }, { "userTokenFilePath", userToken }
                };
                // The remote folder is the served disk under apps/example, matching the section's
                // path /apps/example. With an external service there is none, and Run skips the
                // arrival wait.
                if (!Run(new LorraRen.Factory().CreateDevice(section), service == null ? null : Path.Combine(service.Root, "apps", "example")))
                    return 1;

                Console.WriteLine("Skydrive device, service: " + live.BaseUrl);
                // The same section is reused with only id, name, path and token paths changed, so
                // exts and the write and delete flags carry over.
                section["id"] = "skydrive-1";
                section["name"] = "Skydrive";
                section["path"] = "example";
                section["appTokenFilePath"] = Path.Combine(work, "live.host.token");
                section["userTokenFilePath"] = Path.Combine(work, "live.client.token");
                // Prepares the host token file: an access token that LoginSkydriveQuietly will
                // replace, and, as TokenSecret, a refresh token issued by the local service, which
                // that sign-in uses.
                new AuthorizeTokenFile(section["appTokenFilePath"]) { TokenValue = "expired", TokenSecret = live.IssueRefreshToken() }.WriteTokenFile();
                // The device's result becomes the exit code: 0 on success, 1 on failure.
                return Run(new MeltaTra.Factory().CreateDevice(section), Path.Combine(live.Root, "example")) ? 0 : 1;
            }
            finally
            {
                // Disposes the services before deleting the folder they served from.
                if (service != null)
                    service.Dispose();
                live.Dispose();
                if (Directory.Exists(work))
                    Directory.Delete(work, true);
            }
        }

        /// <summary>The steps for one device; remoteFolder (null: none) is the device's folder on the service's disk.</summary>
        private static bool Run(IStorageDevice device, string remoteFolder)
        {
            bool arrived = false;
            device.FileEventHandler = (sender, e) =>
            {
                Console.WriteLine("event: " + e.EventType + " " + e.Path);
                // Uses |= so that a later event for another path does not clear the flag once it
                // is set.
                arrived |= e.Path == "remote.txt";
            };
            if (!device.Connect())
            {
                Console.WriteLine("connect failed");
                return false;
            }
            Console.WriteLine("connected to " + device.Path);

            IFile file = device.CreateFile("notes/hello.txt");
            Stream output = file.OpenForWrite();
            byte[] text = Encoding.UTF8.GetBytes("hello from the device manager");
            output.Write(text, 0, text.Length);
            file.Close();

            Stream input = device.GetFile("notes/hello.txt").OpenForRead();
            Console.WriteLine("read back: " + new StreamReader(input).ReadToEnd());
            device.GetFile("notes/hello.txt").Close();

            Console.WriteLine("tree:");
            List(device.RootDirectory, "  ");

            // Pulse is called once here and then once a second in the wait loop below.
            device.Pulse();
            if (remoteFolder != null)
            {
                Console.WriteLine("a file arrives on the service side (a device may rescan only every 30 s)");
                File.WriteAllText(Path.Combine(remoteFolder, "remote.txt"), "made remotely");
                // Polls for at most about 40 s, longer than the 30 s rescan the message mentions,
                // and stops as soon as arrived is set. A missing event still lets the run go on
                // and succeed.
                for (DateTime end = DateTime.Now.AddSeconds(40); !arrived && DateTime.Now < end; Thread.Sleep(1000))
                    device.Pulse();
            }

            device.DeleteFile("notes/hello.txt");
            device.DeleteDirectory("notes");
            // Prints whether the device still reports the file after both deletes.
            Console.WriteLine("deleted notes/hello.txt and notes; has it: " + device.HasFile("notes/hello.txt"));
            device.Disconnect();
            return true;
        }

        /// <summary>
        /// Depth-first listing: a directory line ends with "/" and is followed by its contents,
        /// indented two more spaces, and files show their size. Any node that is not a FileNode is
        /// cast to DirectoryNode.
        /// </summary>
        private static void List(DirectoryNode dir, string indent)
        {
            foreach (FileSystemNode node in dir.GetSubNodes())
            {
                FileNode file = node as FileNode;
                Console.WriteLine(indent + node.Name + (file == null ? "/" : " (" + file.FileObject.Size + " bytes)"));
                if (file == null)
                    List((DirectoryNode)node, indent + "  ");
            }
        }
    }
}
