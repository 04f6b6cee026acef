using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using CppInteropWrapper;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
using Xunit;
using ZwRibbonBase;

namespace CppInteropWrapper.Tests
{
    /// <summary>
    /// A test command that asks the command line for one string and records the answer, so a test
    /// can see which text reached the prompt.
    /// </summary>
    public class Tally
    {
        /// <summary>
        /// Static and never cleared, so the assertion expecting exactly one answer needs this
        /// command to run only once in the test run.
        /// </summary>
        public static readonly List<string> Answers = new List<string>();

        [CommandMethod("TESTS", "Tally", CommandFlags.Modal)]
        public void Count()
        {
            // The text typed after the command name in the command string answers this prompt.
            Answers.Add(Application.DocumentManager.MdiActiveDocument.Editor.GetString("\nCount: ").StringResult);
        }
    }

    /// <summary>
    /// Only OnMessage records anything; SendMessage and PostMessage are empty.
    /// </summary>
    public class CMCppWrapperTests : IZwWpfMsg
    {
        private readonly List<MsgType> m_msgs = new List<MsgType>();

        public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam) { }

        public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam) { }

        public void OnMessage(MsgType nId, object wParam, object lParam)
        {
            m_msgs.Add(nId);
        }

        private static string NewDrawing(string name)
        {
            // The GUID prefix keeps every drawing's path distinct, so a file left in the temp
            // folder by an earlier run never collides.
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + "-" + name + ".dwg");
            new Database(true, false).SaveAs(path, DwgVersion.Current);
            return path;
        }

        private static string[] DocumentNames()
        {
            // Names come in the document manager's enumeration order, which the drop test reads as
            // the order of opening.
            return Application.DocumentManager.Cast<Document>().Select(d => d.Name).ToArray();
        }

        [Fact]
        public void OpenSpecificFileOpensAnExistingDrawingAndNothingForAMissingOne()
        {
            string path = NewDrawing("plan");
            using (CMCppWrapper wrapper = new CMCppWrapper())
            {
                int count = Application.DocumentManager.Count;
                // A missing path returns false and leaves the document count unchanged.
                Assert.False(wrapper.openSpecificFile(path + ".missing"));
                Assert.Equal(count, Application.DocumentManager.Count);

                Assert.True(wrapper.openSpecificFile(path));
                Assert.Equal(count + 1, Application.DocumentManager.Count);
                // The opened document's Name is the full path, hence GetFullPath on the expected
                // value.
                Assert.Equal(Path.GetFullPath(path), Application.DocumentManager.MdiActiveDocument.Name);
            }
        }

        [Fact]
        public void OpenDropFilesOpensTheDroppedFilesInTheOrderTheyCame()
        {
            string first = NewDrawing("first"), second = NewDrawing("second");
            using (CMCppWrapper wrapper = new CMCppWrapper())
            {
                // Queued in reverse order of creation, so the result can only match if opening
                // follows the queue. Nothing opens until openDropFiles.
                wrapper.enqueDropOpenFile(second);
                wrapper.enqueDropOpenFile(first);
                Assert.DoesNotContain(Path.GetFullPath(second), DocumentNames());

                wrapper.openDropFiles();
                string[] names = DocumentNames();
                // Only the last two names are compared, because the document manager is shared and
                // may still hold documents from other tests.
                Assert.Equal(new[] { Path.GetFullPath(second), Path.GetFullPath(first) }, names.Skip(names.Length - 2));
            }
        }

        [Fact]
        public void ExecuteCommandRunsTheCommandStringAsTypedAtTheHostCommandLine()
        {
            // Registering the test assembly's commands lets the host command line find the Tally
            // command.
            CommandLine.Register(typeof(Tally).Assembly);
            using (CMCppWrapper wrapper = new CMCppWrapper())
            {
                wrapper.ExecuteCommand("^C^C_.tally 7", -1);
            }
            // Checked after the using block, so the wrapper has been disposed by the time the
            // answer is read.
            Assert.Equal(new[] { "7" }, Tally.Answers);
        }

        [Fact]
        public void GetCurrentAuthTypeReportsTheRefusalFlaggedOnlyOnAnInstancesFirstCall()
        {
            using (CMCppWrapper wrapper = new CMCppWrapper())
            {
                Assert.Equal(int.MinValue, wrapper.GetCurrentAuthType());
                Assert.Equal(0, wrapper.GetCurrentAuthType());
            }
            using (CMCppWrapper wrapper = new CMCppWrapper())
            {
                // A fresh instance gives int.MinValue again, so the first-call flag belongs to
                // each instance and is not shared.
                Assert.Equal(int.MinValue, wrapper.GetCurrentAuthType());
            }
        }

        [Fact]
        public void HostDocumentEventsReachTheRibbonsMessageBus()
        {
            MsgType[] docMessages = { MsgType.AC_DOC_ACTIVATED, MsgType.AC_DOC_CHANGED, MsgType.AC_DOC_DESTROYED };
            foreach (MsgType nId in docMessages)
                ZwWpfHelp.m_MsgCenter.SubscribeMsg(this, nId);
            using (CMCppWrapper wrapper = new CMCppWrapper())
            {
                Document doc = Application.DocumentManager.Add();
                Application.DocumentManager.Close(doc);
            }
            Application.DocumentManager.Add();
            foreach (MsgType nId in docMessages)
                ZwWpfHelp.m_MsgCenter.UnSubscribeMsg(this, nId);

            // Exactly these four ids in this order. Any message set off by the Add after the
            // wrapper's disposal would arrive before unsubscribing and would show in this list.
            Assert.Equal(new List<MsgType> { MsgType.AC_DOC_ACTIVATED, MsgType.AC_DOC_DESTROYED, MsgType.AC_DOC_ACTIVATED, MsgType.AC_DOC_CHANGED }, m_msgs);
        }
    }
}
