/*
 * Runs the SkydriveDrive device built by MeltaTra.Factory against a local LiveService that serves
 * a temporary folder. Each job (connect, create, move, delete, pulse, raw API calls) is then
 * checked on both the device's tree and the served files. Each test gets a fresh instance: the
 * constructor starts the service, points the static SkydriveTemplate.ServiceBaseUrl at it, seeds
 * three files under cad and writes an app token file. Dispose undoes all of this. Because that URL
 * is static, the assembly attribute turns off parallel test runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using CloudServers;
using MeltaTra;
using Ralbezo.DeviceUtility;
using RalbezoCore;
using RalbezoCore.Device;
using RalbezoCore.File;
using Spring.Social.Skydrive.Api;
using Spring.Social.Skydrive.Api.Impl;
using Xunit;
using CloudDeviceTesting;
using static CloudDeviceTesting.DeviceTestFiles;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MeltaTra.Tests
{
    /// <summary>The Skydrive device's jobs, through MeltaTra.Factory, against the local Live stand-in serving a temporary folder.</summary>
    public class SkydriveDriveTests : IDisposable
    {
        /// <summary>
        /// A GUID in "N" form gives each test instance a folder of its own under the temp path.
        /// </summary>
        private readonly string m_work = Path.Combine(Path.GetTempPath(), "meltatra-tests-" + Guid.NewGuid().ToString("N"));
        private readonly LiveService m_service;
        private readonly string m_remote;
        private readonly string m_appToken;
        private readonly string m_userToken;
        private readonly string m_refreshToken;

        public SkydriveDriveTests()
        {
            m_service = new LiveService(Path.Combine(m_work, "served"));
            SkydriveTemplate.ServiceBaseUrl = m_service.BaseUrl;
            m_remote = Path.Combine(m_service.Root, "cad");
            Seed(m_remote, "a.txt", "alpha");
            Seed(m_remote, Path.Combine("sub", "b.dwg"), "bravo drawing");
            // c.bin is outside the exts list txt;dwg set in CreateDevice, which is why the sub
            // folder's tree shows only b.dwg.
            Seed(m_remote, Path.Combine("sub", "c.bin"), "not a cared type");

            m_appToken = Path.Combine(m_work, "host.token");
            m_userToken = Path.Combine(m_work, "client.token");
            m_refreshToken = m_service.IssueRefreshToken();
            // The app token file starts with a placeholder access token and the service's refresh
            // token as its secret. The connect test checks that the secret has changed afterwards.
            new AuthorizeTokenFile(m_appToken) { TokenValue = "old-access", TokenSecret = m_refreshToken }.WriteTokenFile();
        }

        public void Dispose()
        {
            m_service.Dispose();
            // The static URL is cleared so that no later code reaches the disposed service.
            SkydriveTemplate.ServiceBaseUrl = null;
            Directory.Delete(m_work, true);
        }

        /// <summary>
        /// The config gives the device its path, extensions, write and sync-delete flags and token
        /// files. A null appToken falls back to the token file the constructor wrote.
        /// </summary>
        private SkydriveDrive CreateDevice(string path = "cad", bool syncDelete = true, string appToken = null)
        {
            ConfigSection section = new ConfigSection
            {
                { "id", "skydrive-test" }, { "name", "Skydrive" }, { "path", path }, { "exts", "txt;dwg" },
                { "bCanWrite", "true" }, { "bSyncDelete", syncDelete.ToString() },
                { "appTokenFilePath", appToken ?? m_appToken }, { "userTokenFilePath", m_userToken }
            };
            return (SkydriveDrive)new MeltaTra.Factory().CreateDevice(section);
        }

        private SkydriveDrive Connected(bool syncDelete = true)
        {
            SkydriveDrive device = CreateDevice(syncDelete: syncDelete);
            Assert.True(device.Connect());
            return device;
        }

        /// <summary>Pulse rescans at most once in 30 s: lets that time have passed.</summary>
        private static void LetSyncIntervalPass(SkydriveDrive device)
        {
            // The private field is reached by reflection. If it were renamed, GetField would
            // return null and SetValue would throw a NullReferenceException.
            typeof(SkydriveDrive).GetField("m_LastTrigTime", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(device, DateTime.MinValue);
        }

        private static List<string> Pulse(SkydriveDrive device)
        {
            List<string> events = new List<string>();
            // The handler is replaced on each call, so only this pulse's events are collected.
            device.FileEventHandler = (sender, e) => events.Add(e.EventType + " " + e.Path);
            device.Pulse();
            // An ordinal sort makes the list independent of the order in which the scan visits
            // files.
            return events.OrderBy(e => e, StringComparer.Ordinal).ToList();
        }

        private static string[] Names(DirectoryNode dir)
        {
            return dir.GetSubNodes().Select(n => n.Name).OrderBy(n => n, StringComparer.Ordinal).ToArray();
        }

        [Fact]
        public void Connect_FindsOrCreatesThePathFolders_TreeMirrorsTheRemoteFolder()
        {
            SkydriveDrive device = CreateDevice();

            Assert.True(device.Connect());

            Assert.True(device.IsConnected);
            Assert.Equal(new[] { "a.txt", "sub" }, Names(device.RootDirectory));
            Assert.Equal(new[] { "b.dwg" }, Names((DirectoryNode)device.RootDirectory.GetSubNode("sub")));
            // 13 is the length of the seeded text "bravo drawing".
            Assert.Equal(13, device.GetFile("sub/b.dwg").Size);
            Assert.NotEqual(m_refreshToken, new AuthorizeTokenFile(m_appToken).TokenSecret);

            // A path whose folders do not exist yet is created level by level on connect.
            Assert.True(CreateDevice("cad/new/deeper").Connect());
            Assert.True(Directory.Exists(Path.Combine(m_remote, "new", "deeper")));
        }

        [Fact]
        public void CreateFile_IsUploadedOnClose_AndReadsBack()
        {
            SkydriveDrive device = Connected();

            // Nothing reaches the service until Close, which uploads what was written.
            IFile file = device.CreateFile("new/n.txt");
            byte[] text = Encoding.UTF8.GetBytes("written by the device");
            file.OpenForWrite().Write(text, 0, text.Length);
            file.Close();

            Assert.Equal("written by the device", File.ReadAllText(Path.Combine(m_remote, "new", "n.txt")));
            Assert.Equal("written by the device", ReadAll(device.GetFile("new/n.txt")));
        }

        [Fact]
        public void Move_FileAndFolder()
        {
            SkydriveDrive device = Connected();

            // Moving a.txt into sub first means the folder move then carries it along to
            // other/sub.
            IFile moved = device.MoveFile("a.txt", "sub");
            device.MoveDirectory("sub", "other/sub");

            Assert.Equal("sub/a.txt", moved.RelativePathWithName);
            Assert.Equal("alpha", File.ReadAllText(Path.Combine(m_remote, "other", "sub", "a.txt")));
            Assert.True(File.Exists(Path.Combine(m_remote, "other", "sub", "b.dwg")));
            Assert.False(Directory.Exists(Path.Combine(m_remote, "sub")));
            Assert.Equal(new[] { "other" }, Names(device.RootDirectory));
            Assert.NotNull(((DirectoryNode)device.RootDirectory.GetSubNode("other")).GetSubNode("sub") as DirectoryNode);
        }

        [Fact]
        public void Delete_FileAndFolderWithSyncDelete_KeptWithout()
        {
            SkydriveDrive device = Connected();

            device.DeleteFile("a.txt");
            device.DeleteDirectory("sub");

            // The deletes may finish in the background, so the served folder is polled for up to
            // 5000 ms.
            Assert.True(SpinWait.SpinUntil(() => !File.Exists(Path.Combine(m_remote, "a.txt")) && !Directory.Exists(Path.Combine(m_remote, "sub")), 5000));
            Assert.False(device.HasFile("a.txt"));
            Assert.Empty(device.RootDirectory.GetSubNodes());

            Seed(m_remote, "k.txt", "kept");
            SkydriveDrive keeping = Connected(syncDelete: false);
            keeping.DeleteFile("k.txt");
            // With syncDelete false, the pause gives any background delete time to run before the
            // file's survival is checked.
            Thread.Sleep(200);
            Assert.True(File.Exists(Path.Combine(m_remote, "k.txt")));
        }

        [Fact]
        public void Delete_FailingOnTheService_IsThrown_AndTheFolderStays()
        {
            SkydriveDrive device = Connected();
            File.Delete(Path.Combine(m_remote, "a.txt"));
            // Both items are removed behind the device's back, so the service fails the deletes.
            // The folder node stays in the tree after the failure.
            Directory.Delete(Path.Combine(m_remote, "sub"), true);

            Assert.ThrowsAny<Exception>(() => device.DeleteDirectory("sub"));
            Assert.NotNull(device.RootDirectory.GetSubNode("sub"));
            Assert.ThrowsAny<Exception>(() => device.DeleteFile("a.txt"));
        }

        [Fact]
        public void Pulse_ServiceSideChanges_ArriveAsEvents()
        {
            SkydriveDrive device = Connected();
            // The first pulse after connect reports the whole existing tree as created.
            Assert.Equal(new[] { "DirCreate /sub", "FileCreate a.txt", "FileCreate sub/b.dwg" }, Pulse(device));

            File.WriteAllText(Path.Combine(m_remote, "new.txt"), "new remotely");
            File.WriteAllText(Path.Combine(m_remote, "a.txt"), "alpha, changed remotely");
            // The write time is pushed an hour past Seeded so the change registers as a modify.
            File.SetLastWriteTimeUtc(Path.Combine(m_remote, "a.txt"), Seeded.AddHours(1));
            File.Delete(Path.Combine(m_remote, "sub", "b.dwg"));
            LetSyncIntervalPass(device);

            Assert.Equal(new[] { "FileCreate new.txt", "FileDelete sub/b.dwg", "FileModify a.txt" }, Pulse(device));
            Assert.True(device.HasFile("new.txt"));
            Assert.False(device.HasFile("sub/b.dwg"));
            Assert.Equal("alpha, changed remotely", ReadAll(device.GetFile("a.txt")));
        }

        [Fact]
        public void Pulse_DeviceFolderDeletedOnTheService_RemovesTheLocalSubtree()
        {
            SkydriveDrive device = Connected();
            Pulse(device);

            Directory.Delete(m_remote, true);
            LetSyncIntervalPass(device);

            // The empty path in "DirDelete " is the device's root folder itself.
            Assert.Equal(new[] { "DirDelete ", "DirDelete sub", "FileDelete a.txt" }, Pulse(device));
            Assert.Empty(device.RootDirectory.GetSubNodes());
        }

        [Fact]
        public void Api_RangeDownload_AndTheServiceErrorsUnwrappedOnce()
        {
            ISkydrive api = Connected().m_proxy.ApiClient;
            // The device's folder id is found by listing the drive root by name. The file entry is
            // then found within that folder.
            string folderId = api.GetFilesAsync("me/skydrive").Result.data["cad"].id;
            Entry a = api.GetFilesAsync(folderId).Result.data["a.txt"];

            // Offset 1 and length 3 of "alpha" give the bytes "lph".
            Assert.Equal("lph", Encoding.UTF8.GetString(api.DownloadPartialFileAsync(a.id, 1, 3).Result.Content));

            // Result wraps the failure in an AggregateException whose direct inner exception is
            // the SkydriveApiException, wrapped only once.
            SkydriveApiException missing = Assert.IsType<SkydriveApiException>(Assert.Throws<AggregateException>(() => api.GetAsync("file.999").Result).InnerException);
            Assert.Equal(SkydriveApiError.PathNotFound, missing.Error);
            Assert.Equal("The resource 'file.999' doesn't exist.", missing.Message);
            // Uploading onto the existing a.txt with DoNotOverwrite is refused with BadParameter.
            Task<Entry> kept = api.UploadAsync(new MemoryStream(new byte[1]), "a.txt", folderId, OverwriteOption.DoNotOverwrite);
            Assert.Equal(SkydriveApiError.BadParameter, Assert.IsType<SkydriveApiException>(Assert.Throws<AggregateException>(() => kept.Result).InnerException).Error);
        }

        [Fact]
        public void Connect_WithoutTokenFile_AnswersFalse()
        {
            SkydriveDrive device = CreateDevice(appToken: Path.Combine(m_work, "missing.token"));

            // A missing token file makes Connect answer false rather than throw.
            Assert.False(device.Connect());
            Assert.False(device.IsConnected);
        }
    }
}
