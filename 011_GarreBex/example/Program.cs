/*
 * Returns 2 for a wrong argument count, 1 when loading or saving fails, and 0 otherwise. Between
 * the load and the save it only reads the file's lists.
 */
using System;
using GarreBex;
using ZwRibbonBase;

namespace GarreBexExample
{
    // Usage: GarreBexExample <file.cuix> <saved.cuix>
    // Loads the CUI file, prints its workspaces and its ribbon tabs with their panels, and saves it to the second path.
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: GarreBexExample <file.cuix> <saved.cuix>");
                return 2;
            }
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            if (!file.Load(args[0]))
            {
                Console.Error.WriteLine("cannot load " + args[0]);
                return 1;
            }

            // The current workspace is matched below by reference, so only the entry that is this
            // same object is marked.
            ZwWorkSpaceInfo current = file.GetCurrentWS();
            Console.WriteLine("Workspaces:");
            foreach (ZwWorkSpaceInfo ws in file.m_WorkSpaceInfo)
            {
                Console.WriteLine("  " + ws.Name.sText + (ws == current ? " (current)" : ""));
            }

            Console.WriteLine("Ribbon tabs:");
            foreach (ZwRibbonTabSource tab in file.m_Tabs)
            {
                Console.WriteLine("  " + tab.Name.sText);
                foreach (ZwRibbonPanelSourceReference panelRef in tab.pPanels)
                {
                    // A tab holds only panel ids, which are resolved against the file's panels by
                    // a case-insensitive UID match. The first match wins.
                    ZwRibbonPanelSource panel = file.m_Panels.Find(p => string.Compare(p.UID, panelRef.PanelId, true) == 0);
                    // A reference whose panel is not in the file is printed as its id followed by
                    // "(missing)".
                    Console.WriteLine("    " + (panel != null ? panel.Name.sText : panelRef.PanelId + " (missing)"));
                }
            }

            // The file is written back even though nothing was changed.
            if (!file.Save(args[1]))
            {
                Console.Error.WriteLine("cannot save " + args[1]);
                return 1;
            }
            Console.WriteLine("Saved " + args[1]);
            return 0;
        }
    }
}
