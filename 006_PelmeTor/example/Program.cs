using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using CloudServers;
using RalbezoConfiger;
using RalbezoCore;
using RalbezoCore.Device;
using RalbezoCore.File;

namespace PelmeTor.Example
{
    /// <summary>
    /// The device manager's part for one Baidu device: sign in once (the config tool's step), create the device
    /// through LorraRen.Factory from a configuration section, connect, list, write, read back, pulse, delete.
    /// Usage: PelmeTor.Example.exe [SERVICE_BASE_URL]; without one it serves a temporary folder itself.
    /// </summary>
    public static class Program
    {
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
            string work = Path.Combine(Path.GetTempPath(), "pelmetor-example-" + Guid.NewGuid().ToString("N"));
            BaiduService service = args.Length > 0 ? null : new BaiduService(Path.Combine(work, "served"));
            BaiduUtility.s_sServiceBaseUrl = args.Length > 0 ? args[0] : service.BaseUrl;
            Console.WriteLine("service: " + BaiduUtility.s_sServiceBaseUrl);
            try
            {
                string appToken = Path.Combine(work, "baidu.host.token");
                string userToken = Path.Combine(work, "baidu.client.token");
                IDeviceConfigContract contract = new TelneTo.DeviceConfigContract();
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
                IStorageDevice device = new LorraRen.Factory().CreateDevice(section);
                device.FileEventHandler = (sender, e) => Console.WriteLine("event: " + e.EventType + " " + e.Path);
                if (!device.Connect())
                {
                    Console.WriteLine("connect failed");
                    return 1;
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

                device.Pulse();
                if (service != null)
                {
                    Console.WriteLine("a file arrives on the service side");
                    File.WriteAllText(Path.Combine(service.Root, "apps", "example", "remote.txt"), "made remotely");
                }
                device.Pulse();

                device.DeleteFile("notes/hello.txt");
                device.DeleteDirectory("notes");
                Console.WriteLine("deleted notes/hello.txt and notes; has it: " + device.HasFile("notes/hello.txt"));
                device.Disconnect();
                return 0;
            }
            finally
            {
                if (service != null)
                    service.Dispose();
                if (Directory.Exists(work))
                    Directory.Delete(work, true);
            }
        }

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
