/*
 * Exercises BaiduDevice end to end. Each test builds a device from a configuration section through
 * LorraRen.Factory and connects it with a refresh token read from a token file. It then checks the
 * tree, reads and writes, change pulses, deletes and sign-in against a local BaiduService. The
 * service serves a folder under a per-test temporary directory, so tests change the remote side by
 * editing that folder and check uploads by reading it back. The constructor seeds four files and
 * writes the app token file before any device exists. Dispose stops the service, clears the shared
 * base URL and removes the whole folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using CloudServers;
using PelmeTor;
using Ralbezo.DeviceUtility;
using RalbezoCore;
using RalbezoCore.Device;
using RalbezoCore.File;
using Xunit;
using CloudDeviceTesting;
using static CloudDeviceTesting.DeviceTestFiles;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PelmeTor.Tests
{
    /// <summary>The Baidu device's jobs, through LorraRen.Factory, against the local Baidu stand-in serving a temporary folder.</summary>
    public class BaiduDeviceTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets a fresh folder and never
        /// sees another test's files or tokens.
        /// </summary>
        private readonly string m_work = Path.Combine(Path.GetTempPath(), "pelmetor-tests-" + Guid.NewGuid().ToString("N"));
        private readonly BaiduService m_service;
        private readonly string m_remote;
        private readonly string m_appToken;
        private readonly string m_userToken;
        private readonly string m_refreshToken;

        public BaiduDeviceTests()
        {
            m_service = new BaiduService(Path.Combine(m_work, "served"));
            // The base URL is static and shared by every device, which is why the assembly turns
            // off test parallelization and Dispose sets it back to null.
            BaiduUtility.s_sServiceBaseUrl = m_service.BaseUrl;
            // m_remote is the served folder behind the device's "path" setting /apps/test.
            m_remote = Path.Combine(m_service.Root, "apps", "test");
            // Only a.txt and sub/b.dwg have an extension from the device's "txt;dwg" list;
            // sub/c.bin and readme are seeded to be filtered out.
            Seed(m_remote, "a.txt", "alpha");
            Seed(m_remote, Path.Combine("sub", "b.dwg"), "bravo drawing");
            Seed(m_remote, Path.Combine("sub", "c.bin"), "not a cared type");
            Seed(m_remote, "readme", "no extension");

            m_appToken = Path.Combine(m_work, "host.token");
            m_userToken = Path.Combine(m_work, "client.token");
            m_refreshToken = m_service.IssueRefreshToken();
            // The token file starts with a stale access value and the service's refresh token as
            // its secret, so a successful Connect shows that the refresh works.
            new AuthorizeTokenFile(m_appToken) { TokenValue = "old-access", TokenSecret = m_refreshToken }.WriteTokenFile();
        }

        public void Dispose()
        {
            m_service.Dispose();
            BaiduUtility.s_sServiceBaseUrl = null;
            // The recursive delete removes the served files, the token files and everything the
            // test wrote.
            Directory.Delete(m_work, true);
        }

        private BaiduDevice CreateDevice(bool syncDelete = true, string appToken = null)
        {
            // bSyncDelete arrives as "True" or "False" from bool.ToString; appToken lets one test
            // point at a file that does not exist.
            ConfigSection section = new ConfigSection
            {
                { "id", "baidu-test" }, { "name", "Baidu Pan" }, { "path", "/apps/test" }, { "exts", "txt;dwg" },
                { "bCanWrite", "true" }, { "bSyncDelete", syncDelete.ToString() },
                { "appTokenFilePath", appToken ?? m_appToken }, { "userTokenFilePath", m_userToken }
            };
            // The cast throws InvalidCastException if the factory builds some other device type
            // from this section.
            return (BaiduDevice)new LorraRen.Factory().CreateDevice(section);
        }

        private BaiduDevice Connected(bool syncDelete = true)
        {
            BaiduDevice device = CreateDevice(syncDelete);
            Assert.True(device.Connect());
            return device;
        }

        [Fact]
        public void Connect_WithRefreshToken_TreeMirrorsTheRemoteFolder()
        {
            BaiduDevice device = CreateDevice();

            Assert.True(device.Connect());

            Assert.True(device.IsConnected);
            DirectoryNode root = device.RootDirectory;
            // readme and sub/c.bin are expected to be absent because their extensions are not in
            // "txt;dwg", while the folder sub stays.
            Assert.Equal(new[] { "a.txt", "sub" }, root.GetSubNodes().Select(n => n.Name).OrderBy(n => n));
            Assert.Equal(new[] { "b.dwg" }, ((DirectoryNode)root.GetSubNode("sub")).GetSubNodes().Select(n => n.Name));
            Assert.True(device.HasFile("sub/b.dwg"));
            AuthorizeTokenFile saved = new AuthorizeTokenFile(m_appToken);
            // Both token values differ from what the constructor wrote, so the refreshed tokens
            // were saved back to the file.
            Assert.NotEqual(m_refreshToken, saved.TokenSecret);
            Assert.NotEqual("old-access", saved.TokenValue);
        }

        [Fact]
        public void WriteNewFile_IsUploadedWithinQuota_AndReadsBack()
        {
            BaiduDevice device = Connected();

            IFile file = device.CreateFile("new/n.txt");
            byte[] text = Encoding.UTF8.GetBytes("written by the device");
            file.OpenForWrite().Write(text, 0, text.Length);
            file.Close();

            Assert.Equal("written by the device", File.ReadAllText(Path.Combine(m_remote, "new", "n.txt")));
            Assert.Equal("written by the device", ReadAll(device.GetFile("new/n.txt")));

            // a file listed from the service is overwritten too
            IFile listed = device.GetFile("a.txt");
            listed.OpenForWrite().Write(text, 0, text.Length);
            listed.Close();
            Assert.Equal("written by the device", File.ReadAllText(Path.Combine(m_remote, "a.txt")));

            // Quota becomes the bytes already stored plus 3, so the 21-byte text cannot fit. The
            // write is expected to be refused without throwing, and big.txt must not appear.
            m_service.Quota = Directory.GetFiles(m_service.Root, "*", SearchOption.AllDirectories).Sum(f => new FileInfo(f).Length) + 3;
            IFile tooBig = device.CreateFile("big.txt");
            tooBig.OpenForWrite().Write(text, 0, text.Length);
            tooBig.Close();
            Assert.False(File.Exists(Path.Combine(m_remote, "big.txt")));
        }

        [Fact]
        public void FileInfo_ExistsSizeAndTimes()
        {
            BaiduDevice device = Connected();
            IFile file = device.GetFile("a.txt");

            Assert.True(file.Exists);
            Assert.Equal(5, file.Size);
            // LastModify is expected in local time, as the seeded UTC time converted by
            // ToLocalTime.
            Assert.Equal(Seeded.ToLocalTime(), file.LastModify);
            Assert.NotEqual(DateTime.MinValue, file.Creation);
            // A file that was created but never written reports DateTime.MinValue as its creation
            // time.
            Assert.Equal(DateTime.MinValue, device.CreateFile("new.txt").Creation);

            File.Delete(Path.Combine(m_remote, "a.txt"));
            // Exists is expected to ask the service again rather than reuse the listing from
            // Connect.
            Assert.False(file.Exists);
        }

        [Fact]
        public void Pulse_ServiceSideChanges_ArriveAsEvents()
        {
            BaiduDevice device = Connected();
            List<string> events = new List<string>();
            device.FileEventHandler = (sender, e) => events.Add(e.EventType + " " + e.Path);

            // The first Pulse reports each cared file already present as FileCreate; events are
            // sorted so the test does not rely on their order.
            device.Pulse();
            Assert.Equal(new[] { "FileCreate a.txt", "FileCreate sub/b.dwg" }, events.OrderBy(e => e));

            events.Clear();
            File.WriteAllText(Path.Combine(m_remote, "new.txt"), "new remotely");
            File.WriteAllText(Path.Combine(m_remote, "a.txt"), "alpha, changed remotely");
            // Moving a.txt's time an hour past Seeded gives it a modification time unlike the one
            // the device last saw.
            File.SetLastWriteTimeUtc(Path.Combine(m_remote, "a.txt"), Seeded.AddHours(1));
            File.Delete(Path.Combine(m_remote, "sub", "b.dwg"));
            device.Pulse();

            Assert.Equal(new[] { "FileCreate new.txt", "FileDelete sub/b.dwg", "FileModify a.txt" }, events.OrderBy(e => e));
            Assert.True(device.HasFile("new.txt"));
            Assert.False(device.HasFile("sub/b.dwg"));
            Assert.Equal("alpha, changed remotely", ReadAll(device.GetFile("a.txt")));
        }

        [Fact]
        public void Delete_FileWithSyncDelete_AndFolder()
        {
            BaiduDevice device = Connected();

            device.DeleteFile("a.txt");
            device.DeleteDirectory("sub");

            Assert.False(File.Exists(Path.Combine(m_remote, "a.txt")));
            Assert.False(Directory.Exists(Path.Combine(m_remote, "sub")));
            Assert.False(device.HasFile("a.txt"));
            Assert.Null(device.RootDirectory.GetSubNode("sub"));

            // k.txt is seeded before the second device connects, so it is in that device's
            // listing.
            Seed(m_remote, "k.txt", "kept");
            BaiduDevice keeping = Connected(syncDelete: false);
            // With bSyncDelete false, the served copy is expected to stay after DeleteFile.
            keeping.DeleteFile("k.txt");
            Assert.True(File.Exists(Path.Combine(m_remote, "k.txt")));
        }

        [Fact]
        public void UserName_OfTheSignedInUser()
        {
            BaiduDevice device = Connected();
            Dictionary<string, string> info = new Dictionary<string, string>();

            Assert.True(device.m_proxy.GetAuthorizedUserInfo(info));

            Assert.Equal(m_service.UserName, info["UserName"]);
        }

        [Fact]
        public void TokenRefresh_RebuildsTheApi_AndLogoffEndsTheSignIn()
        {
            TelneTo.DeviceConfigContract contract = Connected().m_proxy;
            object before = contract.Api;

            // OnTokenExpired returns a task; Wait blocks until the refresh finishes, after which
            // Api must be a new object.
            contract.OnTokenExpired().Wait();
            Assert.NotSame(before, contract.Api);

            contract.Logoff();
            Assert.False(contract.IsAuthorized);
            // A second Logoff on a signed-out contract is expected not to throw.
            contract.Logoff();
        }

        [Fact]
        public void Connect_WithoutTokenFile_AnswersFalse()
        {
            BaiduDevice device = CreateDevice(appToken: Path.Combine(m_work, "missing.token"));

            // A missing token file makes Connect answer false instead of throwing.
            Assert.False(device.Connect());
            Assert.False(device.IsConnected);
        }
    }
}
