/*
 * Entry point on an STA thread: it sets up visual styles and text rendering, then passes the
 * command-line arguments to SingleInstanceApplication.Application.Run.
 */
using System;
using System.Windows.Forms;


namespace ZALDETIA.AV6010.InstallApp
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            SingleInstanceApplication.Application.Run(args);
        }
    }
}
