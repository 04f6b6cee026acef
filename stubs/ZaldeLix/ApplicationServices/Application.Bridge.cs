// Stand-in for the CAD host's main window as its managed bridge sees it: product, language, support
// folder, OEM resources, the ribbon's and the focus's state, and command strings sent to the command line.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using EvnoTec.ZaldeLix.EditorInput;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public sealed partial class Application
    {
        public const string ProductName = "ZALDELIX";

        // The host's language, as a Windows locale id (1033: English, United States).
        public static int LanguageId { get; } = 1033;

        // The host's OEM resource file; empty: this host has none.
        public static string CustomResourceFile { get; } = "";

        // The last state the ribbon reported (0/1 minimised, 0xff01..0xff05 which bar shows).
        public static int RibbonMinimize { get; set; }

        // Whether the drawing view has the focus rather than the main window.
        public static bool ViewHasFocus { get; set; }

        public static string LanguageName
        {
            get { return new CultureInfo(LanguageId, false).Name; }
        }

        // The user's roaming support folder, ending with a separator.
        public static string RoamableSupportFolder
        {
            get
            {
                string dir = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ProductName), "Support");
                Directory.CreateDirectory(dir);
                return dir + Path.DirectorySeparatorChar;
            }
        }

        // Asks the user for the workspace to make current; empty when cancelled.
        public static string WorkspaceSwitchTo()
        {
            Document doc = DocumentManager.MdiActiveDocument;
            if (doc == null)
                return "";
            PromptStringOptions options = new PromptStringOptions("\nEnter name of workspace to make current: ");
            options.AllowSpaces = true;
            PromptResult res = doc.Editor.GetString(options);
            return res.Status == PromptStatus.OK ? res.StringResult : "";
        }

        // id -1: the string is typed at the command line; -5 / -2: the ribbon / the menu bar becomes the
        // user interface (RIBBONSTATE); other ids are the main window's menu commands, whose macro is typed the same way.
        // Its popup menus (0xF0A1, 0xE140) and text search (0xF0A0) have no counterpart here.
        public static void ExecuteCommand(string command, int id, int wParam, int lParam)
        {
            if (id == -5 || id == -2)
            {
                SetSystemVariable("RIBBONSTATE", (short)(id == -5 ? 1 : 0));
                return;
            }
            if (id == 0xF0A0 || id == 0xF0A1 || id == 0xE140 || string.IsNullOrEmpty(command))
                return;
            SendCommandString(command);
        }

        // Runs a menu macro as if typed at the "Command:" prompt: leading ^C (cancel) are dropped, as nothing
        // runs while it is sent; a space or ";" is Enter; "_" (global name) and "." (built-in command) before
        // a word are dropped, the stand-in's names being both. A command reads its answers from the macro,
        // then from the user.
        public static void SendCommandString(string macro)
        {
            while (macro.StartsWith("^C"))
                macro = macro.Substring(2);
            Queue<string> items = new Queue<string>();
            foreach (string item in macro.Split(' ', ';'))
            {
                string s = item.StartsWith("_") ? item.Substring(1) : item;
                if (s.Length > 1 && s[0] == '.' && char.IsLetter(s[1]))
                    s = s.Substring(1);
                items.Enqueue(s);
            }
            TextReader user = Console.In;
            Console.SetIn(new MacroReader(items, user));
            try
            {
                Runtime.CommandLine.Loop(new MacroReader(items, null), Console.Out);
            }
            finally
            {
                Console.SetIn(user);
            }
        }

        private sealed class MacroReader : TextReader
        {
            private readonly Queue<string> m_items;
            private readonly TextReader m_then;

            public MacroReader(Queue<string> items, TextReader then)
            {
                m_items = items;
                m_then = then;
            }

            public override string ReadLine()
            {
                if (m_items.Count > 0)
                    return m_items.Dequeue();
                return m_then == null ? null : m_then.ReadLine();
            }
        }
    }
}
