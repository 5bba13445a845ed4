/*
 * Runs the main window of the AV6010 install wizard: wizard buttons on the upper left, a web
 * browser pane on the upper right and an event log list below, plus static helpers for message
 * boxes and fraction parsing. The constructor sets the thread's number format, builds the controls
 * and event log, and picks a per-user data directory. The Shown handler then checks required
 * files, creates and initializes a Tunnel, fetches its configuration and adds wizard buttons bound
 * to tunnel handlers. Log messages are queued under a lock and drained into the list view by a 200
 * ms UI timer. Closing offers to save modified tunnel parameters, shuts the tunnel down, stores
 * the window layout in settings and ends any browser or help process this form started.
 */
namespace ZALDETIA.AV6010.InstallApp
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using System.Drawing;
    using System.Diagnostics;

    /// <summary>
    /// Main form; most device work goes through the Tunnel instance created in the Shown handler,
    /// which is passed this form.
    /// </summary>
    public class AV6010Install : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadParametersFromTunnelToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem saveParametersToTunnelToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem installParametersToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aV6010TunnelGUIToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem tunnelParameterFileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem changeHistoryToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem contentsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aboutAV6010InstallToolStripMenuItem;
        private System.Windows.Forms.ListView listView1;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.WebBrowser webBrowser1;
        private System.Windows.Forms.Timer timer1;
        private System.Windows.Forms.ToolStripMenuItem gainToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem cameraNameToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem settingsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem preferencesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;

        /// <summary>
        /// Browser process started by StartAV6010GUI; null until first started, released and reset
        /// to null when it has exited and is restarted, and closed or killed when the form closes.
        /// </summary>
        private System.Diagnostics.Process m_hAV6010GUI;
        /// <summary>
        /// Same lifecycle as m_hAV6010GUI, for the hh.exe help viewer process.
        /// </summary>
        private System.Diagnostics.Process m_hAV6010_HelpViewer;
        /// <summary>
        /// The order of images in this list sets the event type codes: index 0 error, 1 warning, 2
        /// info, matching addErrorMessage, addWarningMessage and addInfoMessage.
        /// </summary>
        private System.Windows.Forms.ImageList eventLogImageList;
        /// <summary>
        /// Holds the wizard buttons placed in splitContainer2.Panel1; created in the constructor
        /// after InitializeComponent, which is why the panel resize handler checks it for null.
        /// </summary>
        private ButtonArray m_arrPanelButtonControls;
        /// <summary>
        /// Null until AV6010Install_Shown gets past the file check; FormClosing tests for null
        /// because the form can close before it exists.
        /// </summary>
        private Tunnel m_hTunnel;

        /// <summary>
        /// Process-wide switches read through the static accessors below; with simulation mode on,
        /// the Shown handler skips the sync network check.
        /// </summary>
        static private bool m_bDesktopSimulationMode = false;
        static private bool m_bUseFocusMeasurementToComputeReadAngle = false;

        /// <summary>
        /// Caption used for the window title and for every message box helper except the
        /// two-argument AV6010_MessageBox overload, which takes its own caption.
        /// </summary>
        static private string m_strDefaultCaption = "ElviLia" + '®' + " AV6010 Install Wizard";

        /// <summary>
        /// components owns timer1, so disposing the container here also disposes the timer.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer-built layout: splitContainer1 splits horizontally into the upper
        /// splitContainer2 (buttons left, browser right) and the lower event log list; the Edit,
        /// View and Gain menus and two File items start hidden, and timer1 starts enabled at 200 ms
        /// so queued log messages appear from the first tick.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AV6010Install));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.listView1 = new System.Windows.Forms.ListView();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveParametersToTunnelToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.settingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadParametersFromTunnelToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.editToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.installParametersToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.preferencesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.viewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aV6010TunnelGUIToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tunnelParameterFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.changeHistoryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.gainToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cameraNameToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contentsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutAV6010InstallToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 24);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.splitContainer1.Panel1.Controls.Add(this.splitContainer2);
            this.splitContainer1.Panel2.Controls.Add(this.listView1);
            this.splitContainer1.Size = new System.Drawing.Size(549, 359);
            this.splitContainer1.SplitterDistance = 271;
            this.splitContainer1.TabIndex = 0;
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer2.Location = new System.Drawing.Point(0, 0);
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Panel1.AutoScroll = true;
            this.splitContainer2.Panel1.Resize += new System.EventHandler(this.splitContainer2_Panel1_Resize);
            this.splitContainer2.Panel2.Controls.Add(this.webBrowser1);
            this.splitContainer2.Size = new System.Drawing.Size(549, 271);
            this.splitContainer2.SplitterDistance = 183;
            this.splitContainer2.TabIndex = 0;
            // 
            // webBrowser1
            // 
            this.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser1.Location = new System.Drawing.Point(0, 0);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.Size = new System.Drawing.Size(362, 271);
            this.webBrowser1.TabIndex = 0;
            // 
            // listView1
            // 
            this.listView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listView1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listView1.Location = new System.Drawing.Point(0, 0);
            this.listView1.MultiSelect = false;
            this.listView1.Name = "listView1";
            this.listView1.Size = new System.Drawing.Size(549, 84);
            this.listView1.TabIndex = 0;
            this.listView1.UseCompatibleStateImageBehavior = false;
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.editToolStripMenuItem,
            this.viewToolStripMenuItem,
            this.gainToolStripMenuItem,
            this.helpToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional;
            this.menuStrip1.Size = new System.Drawing.Size(549, 24);
            this.menuStrip1.TabIndex = 0;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.saveParametersToTunnelToolStripMenuItem,
            this.settingsToolStripMenuItem,
            this.loadParametersFromTunnelToolStripMenuItem,
            this.exitToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(35, 20);
            this.fileToolStripMenuItem.Text = "File";
            // 
            // saveParametersToTunnelToolStripMenuItem
            // 
            this.saveParametersToTunnelToolStripMenuItem.Name = "saveParametersToTunnelToolStripMenuItem";
            this.saveParametersToTunnelToolStripMenuItem.Size = new System.Drawing.Size(245, 22);
            this.saveParametersToTunnelToolStripMenuItem.Text = "Save Local Parameters to System";
            this.saveParametersToTunnelToolStripMenuItem.Click += new System.EventHandler(this.saveParametersToTunnelToolStripMenuItem_Click);
            // 
            // settingsToolStripMenuItem
            // 
            this.settingsToolStripMenuItem.Enabled = false;
            this.settingsToolStripMenuItem.Name = "settingsToolStripMenuItem";
            this.settingsToolStripMenuItem.Size = new System.Drawing.Size(245, 22);
            this.settingsToolStripMenuItem.Text = "Settings";
            this.settingsToolStripMenuItem.Visible = false;
            // 
            // loadParametersFromTunnelToolStripMenuItem
            // 
            this.loadParametersFromTunnelToolStripMenuItem.Enabled = false;
            this.loadParametersFromTunnelToolStripMenuItem.Name = "loadParametersFromTunnelToolStripMenuItem";
            this.loadParametersFromTunnelToolStripMenuItem.Size = new System.Drawing.Size(245, 22);
            this.loadParametersFromTunnelToolStripMenuItem.Text = "Load Parameters from Tunnel";
            this.loadParametersFromTunnelToolStripMenuItem.Visible = false;
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(245, 22);
            this.exitToolStripMenuItem.Text = "Exit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // editToolStripMenuItem
            // 
            this.editToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.installParametersToolStripMenuItem,
            this.preferencesToolStripMenuItem});
            this.editToolStripMenuItem.Name = "editToolStripMenuItem";
            this.editToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.editToolStripMenuItem.Text = "Edit";
            this.editToolStripMenuItem.Visible = false;
            // 
            // installParametersToolStripMenuItem
            // 
            this.installParametersToolStripMenuItem.Name = "installParametersToolStripMenuItem";
            this.installParametersToolStripMenuItem.Size = new System.Drawing.Size(172, 22);
            this.installParametersToolStripMenuItem.Text = "Install Parameters";
            // 
            // preferencesToolStripMenuItem
            // 
            this.preferencesToolStripMenuItem.Name = "preferencesToolStripMenuItem";
            this.preferencesToolStripMenuItem.Size = new System.Drawing.Size(172, 22);
            this.preferencesToolStripMenuItem.Text = "Preferences";
            // 
            // viewToolStripMenuItem
            // 
            this.viewToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aV6010TunnelGUIToolStripMenuItem,
            this.tunnelParameterFileToolStripMenuItem,
            this.changeHistoryToolStripMenuItem});
            this.viewToolStripMenuItem.Name = "viewToolStripMenuItem";
            this.viewToolStripMenuItem.Size = new System.Drawing.Size(41, 20);
            this.viewToolStripMenuItem.Text = "View";
            this.viewToolStripMenuItem.Visible = false;
            // 
            // aV6010TunnelGUIToolStripMenuItem
            // 
            this.aV6010TunnelGUIToolStripMenuItem.Name = "aV6010TunnelGUIToolStripMenuItem";
            this.aV6010TunnelGUIToolStripMenuItem.Size = new System.Drawing.Size(189, 22);
            this.aV6010TunnelGUIToolStripMenuItem.Text = "AV6010 Tunnel GUI";
            this.aV6010TunnelGUIToolStripMenuItem.Click += new System.EventHandler(this.aV6010TunnelGUIToolStripMenuItem_Click);
            // 
            // tunnelParameterFileToolStripMenuItem
            // 
            this.tunnelParameterFileToolStripMenuItem.Name = "tunnelParameterFileToolStripMenuItem";
            this.tunnelParameterFileToolStripMenuItem.Size = new System.Drawing.Size(189, 22);
            this.tunnelParameterFileToolStripMenuItem.Text = "Tunnel Parameter File";
            // 
            // changeHistoryToolStripMenuItem
            // 
            this.changeHistoryToolStripMenuItem.Name = "changeHistoryToolStripMenuItem";
            this.changeHistoryToolStripMenuItem.Size = new System.Drawing.Size(189, 22);
            this.changeHistoryToolStripMenuItem.Text = "Change History";
            // 
            // gainToolStripMenuItem
            // 
            this.gainToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cameraNameToolStripMenuItem});
            this.gainToolStripMenuItem.Name = "gainToolStripMenuItem";
            this.gainToolStripMenuItem.Size = new System.Drawing.Size(40, 20);
            this.gainToolStripMenuItem.Text = "Gain";
            this.gainToolStripMenuItem.Visible = false;
            // 
            // cameraNameToolStripMenuItem
            // 
            this.cameraNameToolStripMenuItem.Name = "cameraNameToolStripMenuItem";
            this.cameraNameToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.cameraNameToolStripMenuItem.Text = "Camera Name";
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.contentsToolStripMenuItem,
            this.aboutAV6010InstallToolStripMenuItem});
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(40, 20);
            this.helpToolStripMenuItem.Text = "Help";
            // 
            // contentsToolStripMenuItem
            // 
            this.contentsToolStripMenuItem.Enabled = false;
            this.contentsToolStripMenuItem.Name = "contentsToolStripMenuItem";
            this.contentsToolStripMenuItem.Size = new System.Drawing.Size(186, 22);
            this.contentsToolStripMenuItem.Text = "Help Contents";
            this.contentsToolStripMenuItem.Click += new System.EventHandler(this.contentsToolStripMenuItem_Click);
            // 
            // aboutAV6010InstallToolStripMenuItem
            // 
            this.aboutAV6010InstallToolStripMenuItem.Name = "aboutAV6010InstallToolStripMenuItem";
            this.aboutAV6010InstallToolStripMenuItem.Size = new System.Drawing.Size(186, 22);
            this.aboutAV6010InstallToolStripMenuItem.Text = "About AV6010 Install";
            this.aboutAV6010InstallToolStripMenuItem.Click += new System.EventHandler(this.aboutAV6010InstallToolStripMenuItem_Click);
            // 
            // timer1
            // 
            this.timer1.Enabled = true;
            this.timer1.Interval = 200;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // AV6010Install
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(549, 383);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.menuStrip1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.MaximizeBox = false;
            this.Name = "AV6010Install";
            this.Text = "AV6010 Install Demo";
            this.Shown += new System.EventHandler(this.AV6010Install_Shown);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.InstallDemo_FormClosing);
            this.Load += new System.EventHandler(this.InstallDemo_Load);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            this.splitContainer2.ResumeLayout(false);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        public static bool IsDesktopSimulationMode()
        {
            return m_bDesktopSimulationMode;
        }

        public static bool UseFocusMeasurementToComputeReadAngle()
        {
            return m_bUseFocusMeasurementToComputeReadAngle;
        }

        /// <summary>
        /// The Tunnel created in the Shown handler; null before then or when the required-file
        /// check failed.
        /// </summary>
        public Tunnel Tunnel
        {
            get
            {
                return m_hTunnel;
            }
        }

        public static string strDefaultWndCaption
        {
            get 
            { 
                return m_strDefaultCaption;
            }
        }

        /// <summary>
        /// Shows a modal OK box with the default caption and an error icon; the warning and
        /// information variants below differ only by icon.
        /// </summary>
        public static void AV6010_ErrorMessageBox(String strMessage)
        {
            MessageBox.Show(strMessage, m_strDefaultCaption, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public static void AV6010_WarningMessageBox(String strMessage)
        {
            MessageBox.Show(strMessage, m_strDefaultCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        public static void AV6010_MessageBox(String strMessage)
        {
            MessageBox.Show(strMessage, m_strDefaultCaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Uses MessageBox's default OK button and no icon, with the caller's caption.
        /// </summary>
        public static void AV6010_MessageBox(String strMessage, String strWndCaption)
        {
            MessageBox.Show(strMessage, strWndCaption);
        }

        /// <summary>
        /// Returns the button the user pressed, so callers such as the closing handler can branch
        /// on Yes, No or Cancel.
        /// </summary>
        public static System.Windows.Forms.DialogResult AV6010_MessageBox(string strMessage, MessageBoxButtons buttons)
        {
            return (MessageBox.Show(strMessage, m_strDefaultCaption, buttons));
        }

        /// <summary>
        /// Parses a fractional number from a string - if the input includes / and a whole number a double is returned
        /// else the value is returned as a simple double.
        /// </summary>
        /// <param name="strData"></param>
        /// <param name="value"></param>
        /// <returns>true if success, false otherwise</returns>
        public static bool parseFractionalData(string strData, ref double value)
        {
            // Stays false for null, empty or unparsable input, and in those cases value is left
            // exactly as the caller passed it.
            bool retval = false;

            if (!String.IsNullOrEmpty(strData))
            {
                // Trimming first keeps a leading space from being taken as the whole-number
                // separator below.
                strData = strData.Trim();       // trim off any whitespace

                // The fraction path covers both a plain fraction such as "3/4" and a mixed number
                // such as "1 1/2"; everything after the first slash is the denominator.
                if (strData.Contains("/"))
                {
                    // A plain fraction has no whole part, so this default makes "3/4" yield 0 +
                    // 0.75.
                    string strWholeNum = "0";
                    double dTemp = 0;
                    double wholenum, num, denom;

                    // if there is a remainder it's whole number and must be extracted.
                    int index = strData.IndexOf("/");
                    // For "1 1/2" the slash index is 3 and strDenom becomes "2".
                    string strDenom = strData.Substring(index + 1, strData.Length - index - 1);
                    strDenom = strDenom.Trim();

                    // Everything before the slash: "1 1" for the mixed example, "3" for "3/4".
                    string strNum = strData.Substring(0, index);
                    strNum = strNum.Trim();

                    // the whole number comes before a space
                    if (strNum.Contains(" "))
                    {
                        // The space is looked up in the trimmed input rather than in strNum; both
                        // begin at the same character, so the index is the same. For "1 1/2" index
                        // is 1, giving whole number "1" and numerator "1".
                        index = strData.IndexOf(" ");
                        strWholeNum = strData.Substring(0, index);
                        strNum = strNum.Substring(index + 1, strNum.Length - index - 1);
                    }

                    // Any conversion failure, including an empty numerator or denominator, drops
                    // into the empty catch and the method returns false.
                    try
                    {
                        wholenum = Convert.ToDouble(strWholeNum);
                        num = Convert.ToDouble(strNum);
                        denom = Convert.ToDouble(strDenom);

                        // The fraction takes the sign of the whole number: "-1 1/2" gives -1 +
                        // (0.5 × -1) = -1.5 rather than -0.5. A minus on the numerator alone, as
                        // in "-3/4", carries through the division itself to -0.75.
                        value = wholenum + ((num / denom) * ((wholenum < 0) ? -1 : 1));   // <- negative if wholenum negative
                        retval = true;
                    }
                    catch
                    {
                    }
                }
                else
                {
                    try
                    {
                        value = Convert.ToDouble(strData);
                        retval = true;
                    }
                    catch
                    {
                    }
                }
            }

            return (retval);
        }

        /// <summary>
        /// Per-user data directory; the constructor replaces the field default with a folder under
        /// My Documents.
        /// </summary>
        public  string ApplicationLocalDirectoryPath
        {
            get { return m_strAppLocalDirectoryPath; }
        }

        /// <summary>
        /// Folder checked for the required DLLs, the welcome page, the XSLT and the help file;
        /// taken from Application.StartupPath.
        /// </summary>
        public string ApplicationExecutablesDirectoryPath
        {
            get { return m_strAppExecutableDirectoryPath; }
        }

        /// <summary>
        /// Folder of the welcome page loaded in the Shown handler; it starts equal to the
        /// executables folder, where AllRequiredComponentsArePresent checks that page exists.
        /// </summary>
        public string ApplicationHTMLDirectoryPath
        {
            get { return m_strAppHTMLDirectoryPath; }
        }


        /// <summary>
        /// Fallback value; the constructor overwrites it and sets it back to this path only when no
        /// My Documents folder is found.
        /// </summary>
        private string m_strAppLocalDirectoryPath = @"C:\AV6010Install";
        private string m_strAppExecutableDirectoryPath = System.Windows.Forms.Application.StartupPath;
        private string m_strAppHTMLDirectoryPath = System.Windows.Forms.Application.StartupPath;


        /// <summary>
        /// Order matters here: the culture is set before anything parses numbers, the event log
        /// exists before the first addInfoMessage, and the button array needs splitContainer2 from
        /// InitializeComponent.
        /// </summary>
        public AV6010Install()
        {
            try
            {
                // Only the number format is taken from en-US; the user's other culture settings
                // stay as they were, and only the current thread's culture is changed.
                System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo("en-US");
                System.Globalization.NumberFormatInfo appNumberFormat = ci.NumberFormat;
                System.Globalization.CultureInfo myCI = (System.Globalization.CultureInfo)System.Threading.Thread.CurrentThread.CurrentCulture.Clone();
                myCI.NumberFormat = appNumberFormat;
                System.Threading.Thread.CurrentThread.CurrentCulture = myCI;
            }
            catch (Exception excep)
            {
                // A culture failure is reported but not fatal; startup continues with the original
                // culture.
                AV6010_ErrorMessageBox("Caught an exception setting culture's number format." + Environment.NewLine + excep.ToString());
            }

            InitializeComponent();
            // Must follow InitializeComponent because it configures listView1; messages queued
            // from here on show up on the first timer tick.
            createEventLogListView();

            addInfoMessage("Start Application");

            try
            {
                // SpecialDirectories.MyDocuments throws DirectoryNotFoundException when the folder
                // path can't be found; only that exception is caught here.
                m_strAppLocalDirectoryPath =  Microsoft.VisualBasic.FileIO.SpecialDirectories.MyDocuments + "\\AV6010Install";
            }
            catch (System.IO.DirectoryNotFoundException)
            {
                m_strAppLocalDirectoryPath = "C:\\AV6010Install";
                addWarningMessage("Unable to locate a MyDocuments folder for this user.");
            }

            addInfoMessage("Data directory path: " + m_strAppLocalDirectoryPath);

            // Wizard buttons are laid out in the upper-left panel; splitContainer2_Panel1_Resize
            // forwards that panel's size changes to this array.
            m_arrPanelButtonControls = new ButtonArray(splitContainer2.Panel1);

            // Blocks files dropped onto the browser and its context menu while still letting it
            // load the welcome page and follow links.
            webBrowser1.AllowWebBrowserDrop = false;
            webBrowser1.IsWebBrowserContextMenuEnabled = false;
            webBrowser1.AllowNavigation = true;

            // Replaces the designer's title with the default caption.
            this.Text = strDefaultWndCaption;

            // ReadTunnelRegistry returns 0 without other effect, and its result is ignored here.
            ReadTunnelRegistry();
        }


        /// <summary>
        /// creates a listviewcontrol for use as an event log.
        /// </summary>
        private void createEventLogListView()
        {
            // The order of these three images defines the event type codes that displayEvents uses
            // as image indexes.
            eventLogImageList = new ImageList();
            eventLogImageList.Images.Add(global::ZALDETIA.AV6010.InstallApp.Properties.Resources.eventlogError);
            eventLogImageList.Images.Add(global::ZALDETIA.AV6010.InstallApp.Properties.Resources.eventlogWarn);
            eventLogImageList.Images.Add(global::ZALDETIA.AV6010.InstallApp.Properties.Resources.eventlogInfo);

            listView1.Dock = DockStyle.Fill;
            this.listView1.Location = new System.Drawing.Point(0, 0);

            listView1.Name = "listView1";
            // Dock is Fill, so this size only matters until layout runs.
            listView1.Size = new System.Drawing.Size(207, 125);
            listView1.View = View.Details;
            listView1.LabelEdit = true;
            listView1.AllowColumnReorder = true;
            listView1.CheckBoxes = false;
            listView1.FullRowSelect = true;
            listView1.GridLines = true;
            listView1.Sorting = SortOrder.None;
            listView1.SmallImageList = eventLogImageList;

            // A width of -2 sizes the first column to fit its header text; the message column is
            // fixed at 800 pixels.
            listView1.Columns.Add(" Event Type / Time Stamp ", -2, HorizontalAlignment.Center);
            listView1.Columns.Add("Message", 800, HorizontalAlignment.Left);
        }


        /// <summary>
        /// Shared between addEventMsg and displayEvents; every Enqueue and Dequeue takes the
        /// collection's SyncRoot lock.
        /// </summary>
        private Queue<eventListItem> eventListQueue = new Queue<eventListItem>();

        /// <summary>
        /// Add an event log message.  The purpose of this function is
        /// to allow us to protect the event log queue, since we plan to
        /// insert eventlog items into the queue from various threads in addition
        /// to the main UI thread.
        /// </summary>
        /// <param name="nEventType">The number of event type.</param>
        /// <param name="strEventMsg">The STR event MSG.</param>
        /// <returns>0 if success, non-zero if error</returns>
        private int addEventMsg(int nEventType, String strEventMsg)
        {
            // The time stamp is taken here, when the message is queued, not when the timer later
            // shows it, so the log keeps the time of the original event.
            eventListItem newEvent = new eventListItem(nEventType, strEventMsg);
            lock (((System.Collections.ICollection)eventListQueue).SyncRoot)
            {
                // Only the enqueue is inside the lock; building the item happens before it.
                eventListQueue.Enqueue(newEvent);
            }

            // Always 0; the public add...Message wrappers pass this value through.
            return 0;
        }


        /// <summary>
        /// Displays the current Event Messages to the event log list window.
        /// </summary>
        private void displayEvents()
        {
            // are we being called on the correct thread?
            if (listView1.InvokeRequired)
            {
                // nope... bail out for this time.
                return;
            }

            // The count is read once, so only messages present at this moment are shown; ones
            // added during the loop wait for the next tick.
            int NumberOfElements = eventListQueue.Count;
            if (NumberOfElements > 0)
            {
                for (; NumberOfElements > 0; NumberOfElements--)
                {
                    eventListItem DequeuedItem = null;

                    lock (((System.Collections.ICollection)eventListQueue).SyncRoot)
                    {
                        DequeuedItem = eventListQueue.Dequeue();
                    }
                    // m_nEventType is used directly as the image index into eventLogImageList: 0
                    // error, 1 warning, 2 info.
                    ListViewItem item1 = new ListViewItem(DequeuedItem.m_strEventTime, DequeuedItem.m_nEventType);
                    // Checked has no visible effect because CheckBoxes is false in
                    // createEventLogListView.
                    item1.Checked = true;

                    item1.SubItems.Add(DequeuedItem.m_strEventMessage);
                    listView1.Items.Add(item1);
                }
            }
        }


        /// <summary>
        /// These wrappers only choose the event type and icon: error 0, warning 1, info 2.
        /// </summary>
        public int addErrorMessage(String strMessage)
        {
            return (addEventMsg(0, strMessage));
        }


        public int addWarningMessage(String strMessage)
        {
            return (addEventMsg(1, strMessage));
        }

        public int addInfoMessage(String strMessage)
        {
            return (addEventMsg(2, strMessage));
        }

        /// <summary>
        /// The null check covers any resize that happens before the constructor creates the button
        /// array.
        /// </summary>
        private void splitContainer2_Panel1_Resize(object sender, EventArgs e)
        {
            if (m_arrPanelButtonControls != null)
            {
                m_arrPanelButtonControls.Resize();
            }
        }


        /// <summary>
        /// A Windows Forms timer ticks on the UI thread every 200 ms, so displayEvents does not
        /// take its InvokeRequired exit when called from here.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            displayEvents();        // display any queued event log messages.
        }


        /// <summary>
        /// Adds the new button.
        /// </summary>
        /// <param name="tunnelComponent">The tunnel component.</param>
        /// <param name="strActionText">The button text.</param>
        /// <param name="eventHandler">The click handler.</param>
        public int AddTunnelComponentActionToForm(TunnelComponent tunnelComponent, 
                                                  string strActionText,
                                                  EventHandler eventHandler)
        {
            // Delegates to the button array and always returns 0.
            m_arrPanelButtonControls.AddNewButton(tunnelComponent, strActionText, eventHandler);
            return (0);
        }

        public void FormClickHandler(object sender, EventArgs e)
        {
            // Expects a Button as sender; the cast throws for any other control.
            Button b = (Button)sender;
            // Loads the bitmap from an embedded resource in this type's namespace and marks the
            // clicked button with it.
            b.Image = new Bitmap(GetType(), "UncheckedButton.bmp");
            b.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;

            AV6010_MessageBox("FORM Handler: You have clicked a button.");
        }

        public int EnableUIControls(bool bEnableControls)
        {
            // Walks the button array through ICollection and treats each element as a Button.
            System.Collections.ICollection localButtons = m_arrPanelButtonControls;
            foreach (Button b in localButtons)
            {
                b.Enabled = bEnableControls;
            }

            // The load and save menu items follow the same enabled state as the buttons.
            loadParametersFromTunnelToolStripMenuItem.Enabled = bEnableControls;
            saveParametersToTunnelToolStripMenuItem.Enabled = bEnableControls;

            return (0);
        }


        /// <summary>
        /// Restores the saved window bounds and splitter positions, falling back to defaults when
        /// any saved value is out of range.
        /// </summary>
        private void InstallDemo_Load(object sender, EventArgs e)
        {
            Rectangle workingArea = Screen.PrimaryScreen.Bounds;
            Rectangle savedBounds = ZALDETIA.AV6010.InstallApp.Properties.Settings.Default.MainFormBounds;
            int spli1Distance = ZALDETIA.AV6010.InstallApp.Properties.Settings.Default.Split1Distance;
            int spli2Distance = ZALDETIA.AV6010.InstallApp.Properties.Settings.Default.Split2Distance;

            // Rejects bounds within 5 pixels of the top or left edge, narrower or shorter than 50
            // pixels, or extending past the primary screen, and splitter distances below 2 or
            // beyond the saved height or width.
            if (savedBounds.X < 5 ||
                savedBounds.Width < 50 ||
                savedBounds.Y < 5 ||
                savedBounds.Height < 50 ||
                savedBounds.Right > workingArea.Right ||
                savedBounds.Bottom > workingArea.Bottom ||
                spli1Distance < 2 ||
                spli1Distance > savedBounds.Height ||
                spli2Distance < 2 ||
                spli2Distance > savedBounds.Width)
            {
                // The fallback fills the primary screen's full bounds; for a 1920 by 1080 screen
                // the splitters go to 1080 * 4 / 5 = 864 and 1920 / 5 = 384.
                savedBounds = workingArea;
                spli1Distance = (savedBounds.Height*4) / 5;
                spli2Distance = savedBounds.Width / 5;
            }

            // Bounds are set before the splitter distances so the distances apply to the final
            // container sizes.
            this.SetDesktopBounds(savedBounds.Left, savedBounds.Top, savedBounds.Width, savedBounds.Height);
            splitContainer1.SplitterDistance = spli1Distance;
            splitContainer2.SplitterDistance = spli2Distance;
        }

        /// <summary>
        /// Startup work runs once the window has been shown; each failed step closes the form, and
        /// FormClosing then runs with whatever has been created so far.
        /// </summary>
        private void AV6010Install_Shown(object sender, EventArgs e)
        {
            int retval = 0;

            // check that our components directory is OK
            string strErrorMsg = string.Empty;
            // Required files are checked before the Tunnel is created, so a missing file closes
            // the form with m_hTunnel still null.
            if (!AllRequiredComponentsArePresent(ref strErrorMsg))
            {
                AV6010_ErrorMessageBox(strErrorMsg);
                this.Close();
                return;
            }

            // start initializing
            m_hTunnel = new Tunnel(this);
            // A nonzero result from this or later tunnel steps closes the form; this method shows
            // no message of its own for it.
            if (m_hTunnel.initialize() != 0)
            {
                this.Close();
                return;
            }

            // check that there is a tunnel on the network
            if (!IsDesktopSimulationMode() && (m_hTunnel.CheckIntraAV6010NetworkConnectionOK() != 0))
            {
                // The message quotes TunnelDHCPServerIPAddr from the initialized tunnel.
                AV6010_ErrorMessageBox(string.Format("Error: Unable to detect a AV6010 sync network connection at: '{0}'.{1}Verify that this PC is connected to the AV6010 sync network.", m_hTunnel.TunnelDHCPServerIPAddr, Environment.NewLine));
                this.Close();
                return;
            }

            // Retrieve XML parameter file from the AV6010.
            retval = m_hTunnel.GetTunnelConfigurationFile();
            if (retval != 0)
            {
                // Shows the failure in the browser pane as well as in a message box before
                // closing.
                webBrowser1.DocumentText = "<html><body>" + "Fatal Error: Unable to get XML parameter file from tunnel." + "</body></html>";
                AV6010_ErrorMessageBox("Error: Unable to get XML parameter file from tunnel.");
                this.Close();
                return;
            }
            // The welcome page loads only after the configuration file was retrieved.
            webBrowser1.Url = new Uri(ApplicationHTMLDirectoryPath + "\\Welcome_to_AV6010_InstallWizard.htm");
            webBrowser1.Refresh(WebBrowserRefreshOption.Completely);

            // now instantiate and initialize all the components
            retval = m_hTunnel.CreateTunnelComponents();
            // Components are created only after the configuration file is retrieved, and a failure
            // closes the form.
            if (retval != 0)
            {
                this.Close();
                return;
            }

            // check for line rate issues
            if (m_hTunnel.IsLineRateValid() == false)
            {
                // A line rate problem only warns; startup carries on.
                String strWarnMsg = "At least one camera exceeds its maximum line rate specification -- see event view for details." + Environment.NewLine;
                strWarnMsg += "Check that the conveyor speed and camera LPI values are within recommended ranges." + Environment.NewLine;
                strWarnMsg += "Camera performance is not guaranteed when it's operated outside of its line rate limit." + Environment.NewLine;
                AV6010_WarningMessageBox(strWarnMsg);
            }
            // Its result is not used here.
            m_hTunnel.DoesTunnelCameraFSMFaultExist();

            // add all the possible wizard buttons
            m_arrPanelButtonControls.AddNewButton(m_hTunnel, "Tunnel", new EventHandler(m_hTunnel.AutoCalibrationWizardHandler));
            // The Tunnel button is always added, Package Dimensions only for a dimensioning
            // conveyor, then Verify; button order follows these calls.
            if (m_hTunnel.getConveyor.IsADimensioningTunnel == true)
            {
                m_arrPanelButtonControls.AddNewButton(m_hTunnel, "Package Dimensions", new EventHandler(m_hTunnel.DimensioningWizardHandler));
            }
            m_arrPanelButtonControls.AddNewButton(m_hTunnel, "Verify", new EventHandler(m_hTunnel.VerifyWizardHandler));
        }


        /// <summary>
        /// Runs for every close path, including the early closes in the Shown handler.
        /// </summary>
        private void InstallDemo_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (m_hTunnel != null)
            {
                if (m_hTunnel.IsTunnelParameterSaveRequired == true)
                {
                    // Yes saves before shutdown, No shuts down without saving, Cancel keeps the
                    // form open.
                    DialogResult result = AV6010_MessageBox("The tunnel configuration has been modified by this application.  Update the tunnel configuration with local changes before exit?", MessageBoxButtons.YesNoCancel);
                    if (result == DialogResult.Yes)
                    {
                        Tunnel.SaveXMLParameterToTunnelCommand saveParameterHandler = new Tunnel.SaveXMLParameterToTunnelCommand(m_hTunnel);
                        saveParameterHandler.Execute();
                    }
                    else if (result == DialogResult.Cancel)
                    {
                        // don't close UNLESS this is a system shutdown
                        if ((e.CloseReason != CloseReason.TaskManagerClosing) &&
                             (e.CloseReason != CloseReason.WindowsShutDown))
                        {
                            // Cancel is ignored for Task Manager and Windows shutdown closes,
                            // which fall through to Shutdown and the settings save.
                            e.Cancel = true;
                            return;
                        }
                    }
                }

                // Shutdown also runs when the user chose not to save.
                m_hTunnel.Shutdown();
            }

            // Stops log refreshes before the layout is written to settings.
            timer1.Stop();
            ZALDETIA.AV6010.InstallApp.Properties.Settings.Default.Split1Distance = splitContainer1.SplitterDistance;
            ZALDETIA.AV6010.InstallApp.Properties.Settings.Default.Split2Distance = splitContainer2.SplitterDistance;
            // DesktopBounds is what InstallDemo_Load checks and restores on the next start.
            ZALDETIA.AV6010.InstallApp.Properties.Settings.Default.MainFormBounds = DesktopBounds;
            ZALDETIA.AV6010.InstallApp.Properties.Settings.Default.Save();

            try
            {
                if (m_hAV6010GUI != null)
                {
                    if (!m_hAV6010GUI.HasExited)
                    {
                        // CloseMainWindow asks the process to close; if it returns false, meaning
                        // the request could not be sent to a main window, the process is killed.
                        if (!m_hAV6010GUI.CloseMainWindow())
                        {
                            m_hAV6010GUI.Kill();
                        }
                    }
                    // Process.Close releases this object's resources; the field is then cleared.
                    m_hAV6010GUI.Close();
                    m_hAV6010GUI = null;                    
                }
            }
            catch (System.Exception excep)
            {
                // A failure here is reported, and the help viewer is still handled in its own try
                // block.
                AV6010_MessageBox("CloseFromNext Exception while shutting down AV6010 GUI Process: " + excep.Message);
            }

            try
            {
                // Same close-or-kill sequence as for the browser process.
                if (m_hAV6010_HelpViewer != null)
                {
                    if (!m_hAV6010_HelpViewer.HasExited)
                    {
                        if (!m_hAV6010_HelpViewer.CloseMainWindow())
                        {
                            m_hAV6010_HelpViewer.Kill();
                        }
                    }
                    m_hAV6010_HelpViewer.Close();
                    m_hAV6010_HelpViewer = null;
                }
            }
            catch (System.Exception excep)
            {
                AV6010_MessageBox("CloseFromNext Exception while shutting down AV6010 Help Process: " + excep.Message);
            }
        }


        /// <summary>
        /// Renders an XML parameter file to HTML with defaultss.xslt and shows it in the browser
        /// pane; returns 0 on success and -10 for a missing stylesheet or any load or transform
        /// exception.
        /// </summary>
        private int DisplayXMLParameterFileInWebControl(string strXMLParameterFileName)
        {
            int retVal = 0;
            // Paths in this method are built from the process's current directory.
            string strXSLTFileName = System.Environment.CurrentDirectory + "\\defaultss.xslt";
            
            if (System.IO.File.Exists(strXSLTFileName) == true)
            {
                try
                {
                    System.Xml.Xsl.XslCompiledTransform xslTransform = new System.Xml.Xsl.XslCompiledTransform();
                    xslTransform.Load(strXSLTFileName);

                    string strHTMLFileName = System.Environment.CurrentDirectory + "\\" + "TunnelParams.html";
                    // Writes the HTML to TunnelParams.html, replacing any earlier copy, and the
                    // browser then loads that file.
                    xslTransform.Transform(strXMLParameterFileName, strHTMLFileName);

                    webBrowser1.Url = new Uri(strHTMLFileName);
                    webBrowser1.Refresh(System.Windows.Forms.WebBrowserRefreshOption.Completely);
                }
                catch (System.Exception e)
                {
                    retVal = -10;
                    AV6010_ErrorMessageBox("XML Display Exception caught in file '" + strXMLParameterFileName + "'. Cause: " + e.Message);
                }
            }
            else
            {
                AV6010_ErrorMessageBox("Fatal Error: The file '" + strXSLTFileName + "' does not exist.");
                retVal = -10;
            }

            return retVal;
        }

        /// <summary>
        /// This function starts up the AV6010 Web browser GUI.
        /// </summary>
        /// <returns></returns>
        private int StartAV6010GUI()
        {
            // Returns 0 when the process starts or one is already held, and -2 if starting throws.
            int retVal = 0;
            try
            {
                // Does nothing while a process object is held; the menu handler clears it after
                // exit so it can be started again.
                if (m_hAV6010GUI == null)
                {
                    m_hAV6010GUI = new System.Diagnostics.Process();

                    // Opens Internet Explorer at the tunnel's DHCP server address over HTTP.
                    string strURL = @"http://" + Tunnel.TunnelDHCPServerIPAddr;
                    ProcessStartInfo psi = new ProcessStartInfo("IExplore.exe", strURL);
                    psi.WindowStyle = ProcessWindowStyle.Normal;

                    m_hAV6010GUI.StartInfo = psi;
                    m_hAV6010GUI.Start();

                    if (m_hAV6010GUI == null)
                    {
                        AV6010_MessageBox("Unable to start AV6010 Web browser GUI.");
                        retVal = -1;
                    }
                }
            }
            catch (System.Exception excep)
            {
                AV6010_MessageBox("Exception occured while trying to start AV6010 Web browser GUI: " + excep.Message);
                retVal = -2;
            }

            return retVal;
        }


        /// <summary>
        /// This function starts up the AV6010 Setup Application's HTMLH Help System.
        /// </summary>
        /// <returns></returns>
        private int StartAV6010HelpViewer()
        {
            // Returns 0 when the viewer starts or one is already held, and -2 when the .chm file
            // is missing or starting throws.
            int retVal = 0;
            try
            {
                if (m_hAV6010_HelpViewer == null)
                {
                    string strHelpFileName = ApplicationExecutablesDirectoryPath + "\\Axcess_Setup_Software_for_Axiom.chm";

                    if (System.IO.File.Exists(strHelpFileName) == false)
                    {
                        AV6010_ErrorMessageBox("Error: The help file '" + strHelpFileName + "' does not exist.");
                        retVal = -2;
                    }
                    else
                    {
                        m_hAV6010_HelpViewer = new System.Diagnostics.Process();
                        // hh.exe opens the compiled HTML help file passed as its argument.
                        ProcessStartInfo psi = new ProcessStartInfo("hh.exe", strHelpFileName);
                        psi.WindowStyle = ProcessWindowStyle.Normal;

                        m_hAV6010_HelpViewer.StartInfo = psi;
                        m_hAV6010_HelpViewer.Start();

                        if (m_hAV6010_HelpViewer == null)
                        {
                            AV6010_MessageBox("Unable to start AV6010 Help Viewer.");
                            retVal = -1;
                        }
                    }
                }
            }
            catch (System.Exception excep)
            {
                AV6010_MessageBox("Exception occured while trying to start AV6010 Help Viewer: " + excep.Message);
                retVal = -2;
            }

            return retVal;
        }


        /// <summary>
        /// Returns 0 and does nothing else.
        /// </summary>
        public int ReadTunnelRegistry()
        {
            int retVal = 0;
            return (retVal);
        }


        /// <summary>
        /// Checks six files in the executables folder in a fixed order and stops at the first one
        /// missing, putting its path in strErrorMsg; on success strErrorMsg is left as passed.
        /// </summary>
        private bool AllRequiredComponentsArePresent(ref string strErrorMsg)
        {
            string fileToBeChecked = ApplicationExecutablesDirectoryPath + "\\iMX31Interface.dll";
            if (!System.IO.File.Exists(fileToBeChecked))
            {
                strErrorMsg = "Fatal Error: The file '" + fileToBeChecked + "' does not exist.";
                return false;
            }

            fileToBeChecked = ApplicationExecutablesDirectoryPath + "\\FocusQualityTool.dll";
            if (!System.IO.File.Exists(fileToBeChecked))
            {
                strErrorMsg = "Fatal Error: The file '" + fileToBeChecked + "' does not exist.";
                return false;
            }

            fileToBeChecked = ApplicationExecutablesDirectoryPath + "\\WizardCtrl.dll";
            if (!System.IO.File.Exists(fileToBeChecked))
            {
                strErrorMsg = "Fatal Error: The file '" + fileToBeChecked + "' does not exist.";
                return false;
            }

            fileToBeChecked = ApplicationExecutablesDirectoryPath + "\\Welcome_to_AV6010_InstallWizard.htm";
            if (!System.IO.File.Exists(fileToBeChecked))
            {
                strErrorMsg = "Fatal Error: The html file '" + fileToBeChecked + "' does not exist.";
                return false;
            }

            fileToBeChecked = ApplicationExecutablesDirectoryPath + "\\defaultss.xslt";
            if (!System.IO.File.Exists(fileToBeChecked))
            {
                strErrorMsg = "Fatal Error: The XSLT file '" + fileToBeChecked + "' does not exist.";
                return false;
            }
            
            fileToBeChecked = ApplicationExecutablesDirectoryPath + "\\CameraPoseUtility.dll";
            if (!System.IO.File.Exists(fileToBeChecked))
            {
                strErrorMsg = "Fatal Error: The file '" + fileToBeChecked + "' does not exist.";
                return false;
            }

            // all the required components are present
            return (true);
        }


        // all the event handlers go here
        private void aV6010TunnelGUIToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Three cases: never started, started but exited (release and restart), still running
            // (leave it alone).
            if (m_hAV6010GUI == null)                // process hasn't been started, so start it for the first time
            {
                StartAV6010GUI();
            }
            else if (m_hAV6010GUI.HasExited == true)             // process died, restart it
            {
                // The old Process object is released before StartAV6010GUI creates a new one.
                m_hAV6010GUI.Close();
                m_hAV6010GUI = null;
                StartAV6010GUI();
            }
            
            // otherwise process is still running, so nothing to do
        }

        private void contentsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Same pattern for the help viewer; the Help Contents item starts disabled in the
            // designer.
            if (m_hAV6010_HelpViewer == null)                // process hasn't been started, so start it for the first time
            {
                StartAV6010HelpViewer();
            }
            else if (m_hAV6010_HelpViewer.HasExited == true)             // process died, restart it
            {
                m_hAV6010_HelpViewer.Close();
                m_hAV6010_HelpViewer = null;
                StartAV6010HelpViewer();
            }

            // otherwise process is still running, so nothing to do
        }

        private void saveParametersToTunnelToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Asks for confirmation, then runs the same save command the closing handler uses.
            if (AV6010_MessageBox("Update system with local parameter file?", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                Tunnel.SaveXMLParameterToTunnelCommand saveParameterHandler = new Tunnel.SaveXMLParameterToTunnelCommand(m_hTunnel);
                saveParameterHandler.Execute();
            }
        }

        private void aboutAV6010InstallToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Shown modally and disposed explicitly, since a form shown with ShowDialog is not
            // disposed when it closes.
            AboutAppForm about = new AboutAppForm();
            about.ShowDialog();
            about.Dispose();
        }

        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Goes through FormClosing, so unsaved tunnel changes still prompt before exit.
            this.Close();
        }

        /// <summary>
        /// One queued log entry; its time string is fixed when the item is constructed.
        /// </summary>
        private class eventListItem
        {
            public String m_strEventTime;
            public String m_strEventMessage;
            public int m_nEventType;
            /// <summary>
            /// Indexed with DateTime.Month - 1, since Month runs from 1 to 12.
            /// </summary>
            static String[] strMonths = { "Jan", "Feb", "Mar", "Apr", "May", "June", "July", "Aug", "Sep", "Oct", "Nov", "Dec" };

            public eventListItem()
            {
                initialize();
                m_nEventType = 0;
                m_strEventMessage = string.Empty;
            }

            public eventListItem(int nEventType, string strEventMsg)
            {
                initialize();
                m_nEventType = nEventType;
                m_strEventMessage = strEventMsg;
            }

            private void initialize()
            {
                DateTime now = DateTime.Now;

                // Hour is unpadded while minutes and seconds always have two digits, so 9 hours, 5
                // minutes and 3 seconds gives "  9:05:03", followed by the day, month name and
                // year.
                m_strEventTime = "  " + now.Hour.ToString() + ":" + now.Minute.ToString("d2") + ":"
                   + now.Second.ToString("d2") + "   " + now.Day.ToString() + "-"
                   + strMonths[now.Month - 1] + " " + now.Year.ToString();
            }
        }


     }
}
