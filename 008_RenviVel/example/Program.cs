using System;
using System.Windows;
using RenviVel;

namespace RenviVel.Example
{
    // Shows the dialog library's launcher window: each of its buttons opens one dialog box,
    // the two language buttons switch the dialogs' strings (Ini.SetCulture).
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            Application app = new Application();
            return app.Run(new Startup());
        }
    }
}
