/*
 * Runs the installer through the Visual Basic application framework as a single-instance Windows
 * Forms app, showing a splash screen before the AV6010Install main form. A static property hands
 * out one shared instance.
 */
using Microsoft.VisualBasic.ApplicationServices;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    class SingleInstanceApplication : WindowsFormsApplicationBase
    {
        private static SingleInstanceApplication application;

        public SingleInstanceApplication()
            : base()
        {
            // With this set, a second launch signals the running instance instead of starting
            // another one.
            this.IsSingleInstance = true;
        }

        internal static SingleInstanceApplication Application
        {
            get
            {
                // Created on first access and reused afterwards, so every caller gets the same
                // instance.
                if (application == null)
                {
                    application = new SingleInstanceApplication();
                }

                return application;
            }
        }

        protected override void OnCreateMainForm()
        {
            // The framework runs its message loop on whatever form MainForm holds after this
            // returns.
            this.MainForm = new AV6010Install();
            base.OnCreateMainForm();
        }

        protected override void OnCreateSplashScreen()
        {
            // The base class keeps the splash up at least MinimumSplashScreenDisplayTime after it
            // is shown, then closes it once the main form has loaded.
            SplashScreen splash = new SplashScreen(3000);
            this.MinimumSplashScreenDisplayTime = splash.MinSplashTimeInMSec;
            this.SplashScreen = splash;
            base.OnCreateSplashScreen();
        }
    }
}
