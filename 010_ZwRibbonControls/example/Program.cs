using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using Application = EvnoTec.ZaldeLix.ApplicationServices.Application;
using GarreBex;
using ZwRibbonBase;
using ZwRibbonControls;

namespace ZwRibbonExample
{
    // Usage: ZwRibbonExample <main.cuix>
    // Does the CAD host's part: loads the main CUI file into the main tree, shows a window with the application
    // ribbon, builds the ribbon from the current workspace and then opens a drawing, raises Idle while the window is
    // idle and gives the ribbon the drawing's title once the window is laid out.
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length != 1)
            {
                Console.Error.WriteLine("usage: ZwRibbonExample <main.cuix>");
                return 2;
            }
            ZwCUIMainTree mainTree = new ZwCUIMainTree();
            if (!mainTree.AddCUIFile(args[0]))
            {
                Console.Error.WriteLine("cannot load " + args[0]);
                return 1;
            }

            CuiRibbon ribbon = new CuiRibbon(mainTree);
            DockPanel panel = new DockPanel();
            DockPanel.SetDock(ribbon, Dock.Top);
            panel.Children.Add(ribbon);
            panel.Children.Add(new Border());
            Window window = new Window();
            window.Title = Application.ProductName;
            window.Width = 1024;
            window.Height = 600;
            window.Content = panel;

            ribbon.InitRibbon(mainTree.GetCurrentWS(), true);
            Application.DocumentManager.Add();
            ComponentDispatcher.ThreadIdle += delegate { Application.RaiseIdle(); };
            window.Loaded += delegate { ribbon.SetChildTitle(Application.DocumentManager.MdiActiveDocument.Name); };
            new System.Windows.Application().Run(window);
            return 0;
        }
    }
}
