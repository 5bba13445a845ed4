using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Xunit;
using ZALDETIA.AV6010.InstallApp;
using ZALDETIA.AV6010.PackageDimensioningWizard;
using ZALDETIA.AV6010.TunnelDataCapture;
using ZALDETIA.AV6010.VerifyTunnelCalibrationWizard;
using Listener = ZALDETIA.AV6010.PkgDimResultsListener.PkgDimensionResultsListener;

namespace CSharpTests
{
    /// <summary>
    /// The ranger sample tunnel built as the program's start-up builds it, on a loopback address
    /// of its own; the test plays the devices' heartbeats (camera N at 127.0.0.N+1).
    /// </summary>
    public class SampleTunnel : IDisposable
    {
        // An address of this run's own, so that other runs' tunnels and stand-ins don't share its ports.
        public static readonly string Pc = "127.0.0." + (100 + System.Diagnostics.Process.GetCurrentProcess().Id % 150);
        public AV6010Install Form;
        public Tunnel Tunnel;

        public SampleTunnel()
        {
            // The runner loads a shadow copy of the program; its camera interface stand-in goes beside it.
            string from = Path.Combine(Path.GetDirectoryName(new Uri(typeof(Camera).Assembly.CodeBase).LocalPath), "iMX31Interface.dll");
            string to = Path.Combine(Path.GetDirectoryName(typeof(Camera).Assembly.Location), "iMX31Interface.dll");
            if (!File.Exists(to)) File.Copy(from, to);
            CaptureTests.OnUiThread(delegate
            {
                Form = new AV6010Install();
                Tunnel = new Tunnel(Form);
                // The main window builds its tunnel in its Shown handler, after that choice.
                typeof(AV6010Install).GetField("m_hTunnel", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(Form, Tunnel);
                // initialize() asks a person to pick the interface on a PC without a tunnel address.
                typeof(Tunnel).GetField("m_strLocalIPAddr", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(Tunnel, Pc);
                Tunnel.TunnelParameterXMLDoc.Load(Path.Combine(Path.GetDirectoryName(Here()), "../../stubs/tunnel/ranger_tunnel/xml/leapfrog_configuration.xml"));
                XmlDocument doc = Tunnel.TunnelParameterXMLDoc;
                XmlNode rangerMac = doc.SelectSingleNode("//Ranger_Configuration/Network/@MAC_ID");
                bool bDone = false;
                Thread beats = new Thread(delegate ()
                {
                    for (; !bDone; Thread.Sleep(200))
                    {
                        // The address text the rangefinder reports; nothing is sent to it.
                        Beat(69, 1, rangerMac == null ? "00-0E-13-00-00-00" : rangerMac.Value, "192.168.0.40");
                        int n = 2;
                        foreach (XmlNode mac in doc.SelectNodes("//Camera_Configuration/Network/@MAC_ID"))
                            Beat(191, 60, mac.Value, "127.0.0." + n++);
                    }
                });
                beats.IsBackground = true;
                beats.Start();
                int nStatus = Tunnel.CreateTunnelComponents();
                bDone = true;
                beats.Join();
                Assert.Equal(0, nStatus);
            });
        }

        static string Here([CallerFilePath] string p = "") { return p; }

        static void Beat(int size, int at, string mac, string ip)
        {
            byte[] b = new byte[size];
            Encoding.ASCII.GetBytes(mac).CopyTo(b, at);
            Encoding.ASCII.GetBytes(ip).CopyTo(b, at + 18);
            using (UdpClient u = new UdpClient()) u.Send(b, b.Length, Pc, 10002);
        }

        public void Dispose() { Tunnel.Shutdown(); }
    }

    public class CaptureTests : IClassFixture<SampleTunnel>
    {
        readonly SampleTunnel f;
        public CaptureTests(SampleTunnel fixture) { f = fixture; }

        [Fact]
        public void DimensioningWizardSummarisesCorrectionsOfTwoMeasuredBoxes()
        {
            OnUiThread(delegate
            {
                using (DimensioningCalibrationWizard w = new DimensioningCalibrationWizard(f.Form, f.Tunnel))
                {
                    w.Show();
                    Gui.Wizard.Wizard wiz = Find<Gui.Wizard.Wizard>(w, "wizard1");
                    wiz.Next();
                    Measure(w, wiz, "1", "12", "9", "4", "12.2 x 9.1 x 3.9", true);
                    Measure(w, wiz, "2", "20", "10", "15", "20.3x10.2x15.4", false);
                    PumpUntil(() => wiz.Page.Name == "SummaryWizPg");
                    string s = Find<Label>(w, "lblSummaryInfo").Text;
                    Assert.Contains("Correction Correction Factors: DPI=1.0110, LPI=1.0164, Height=72.10 inches", s);
                    Assert.Contains("Computed Correction Factors: DPI=1.0153, LPI=1.0156, Height=71.85 inches", s);
                    Assert.Single(s.Split(new[] { "out of tolerance: Height." }, StringSplitOptions.None).Skip(1));
                    Assert.True(s.IndexOf("out of tolerance") > s.IndexOf("Box #2"));
                }
            });
        }

        // Types a box's size, then the dimensioner reports it (after a message of another type).
        void Measure(Form w, Gui.Wizard.Wizard wiz, string box, string l, string wd, string h, string measured, bool otherTypeFirst)
        {
            Find<TextBox>(w, "txtCalibBox" + box + "Length").Text = l;
            Find<TextBox>(w, "txtCalibBox" + box + "Width").Text = wd;
            Find<TextBox>(w, "txtCalibBox" + box + "Height").Text = h;
            wiz.Next();
            PumpUntil(() => Find<Label>(w, "lblBox" + box + "MeasureStatus").Text.StartsWith("Waiting"));
            if (otherTypeFirst) SendDim(17, "30x30x30");
            SendDim(18, measured);
            PumpUntil(() => wiz.Page.Name != "Box" + box + "MeasurementWizPg");
        }

        [Fact]
        public void DimensionListenerFailsWithoutAValidResult()
        {
            foreach (Tuple<string, Listener.eErrorCode> k in new[] { Tuple.Create((string)null, Listener.eErrorCode.Timeout),
                Tuple.Create("12.2x9.1", Listener.eErrorCode.DimResultStringParamCount), Tuple.Create("12.2xABCx3.9", Listener.eErrorCode.ParamConversionError) })
            {
                Listener l = new Listener(new Listener.RcvPkgDimMsgInputParams { m_hTunnel = f.Tunnel, m_nReceiveMsgTimeoutInMSec = 1500 });
                Thread t = new Thread(delegate () { l.ReceivePkgDimResultsMsg(null); });
                t.Start();
                while (k.Item1 != null && !t.Join(100)) SendDim(18, k.Item1);
                t.Join();
                string strError;
                Listener.eErrorCode code = l.GetErrorStatus(out strError);
                Assert.Equal(k.Item2, code);
            }

            // The wizard's Cancel while a box is measured.
            Listener c = new Listener(new Listener.RcvPkgDimMsgInputParams { m_hTunnel = f.Tunnel, m_nReceiveMsgTimeoutInMSec = 60000 });
            ManualResetEvent done = new ManualResetEvent(false);
            Listener.RcvPkgDimResultsMsgCompleteEventArgs result = null;
            c.RcvPkgDimResultsMsgCompleted += delegate (object s, Listener.RcvPkgDimResultsMsgCompleteEventArgs e) { result = e; done.Set(); };
            c.ReceivePkgDimResultsMsgAsync(1);
            Thread.Sleep(500);
            c.CancelAsync(1);
            Assert.True(done.WaitOne(5000));
            Assert.True(result.Cancelled);
            Assert.Contains("aborted by user", result.CompletionMessage);
        }

        [Fact]
        public void VerifyWizardShowsTheImageEachCameraSent()
        {
            OnUiThread(delegate
            {
                using (VerifyCalibrationWizard w = new VerifyCalibrationWizard(f.Form, f.Tunnel))
                {
                    w.Show();
                    Gui.Wizard.Wizard wiz = Find<Gui.Wizard.Wizard>(w, "wizard1");
                    wiz.Next();
                    wiz.Next();  // the capture page starts the capture
                    Camera[] cams = Cameras();
                    byte[][] images = new byte[cams.Length][];
                    for (int i = 0; i < cams.Length; i++)
                    {
                        images[i] = Bmp(40 + i);
                        Upload(cams[i].strDeviceIPAddr, images[i], images[i].Length);
                    }
                    PassBox();
                    PumpUntil(() => wiz.Page.Name == "DisplayImagesWizPg");
                    for (int i = 0; i < cams.Length; i++)
                        Assert.Equal(images[i], File.ReadAllBytes(w.ImageDirectoryPathName + cams[i].ComponentName + "TestBox.bmp"));
                    // 16 readings before the trigger, the triggered ones and the first after, 16 after.
                    Assert.Equal(16 + 5 + 16, File.ReadAllLines(w.ImageDirectoryPathName + "RangerTestBoxProfile.log").Length);
                    Button pause = Find<Button>(w, "btnPause"), resume = Find<Button>(w, "btnResume");
                    DateTime shown = DateTime.Now.AddMilliseconds(300);
                    PumpUntil(() => DateTime.Now > shown && pause.Enabled);
                    pause.PerformClick();
                    Assert.True(resume.Enabled && !pause.Enabled);
                    resume.PerformClick();
                    Assert.True(pause.Enabled && !resume.Enabled);
                }
            });
        }

        [Fact]
        public void CaptureFailsOnAnImageShorterThanItsHeaderAndTakesOneImageACamera()
        {
            Camera cam = Cameras()[0];
            string dir = f.Tunnel.LocalDataFileDirectoryPath + "\\";
            TunnelDataCaptureEx cap = new TunnelDataCaptureEx(new TunnelDataCaptureEx.TunnelDataCaptureInputParams { m_hTunnel = f.Tunnel, m_hRanger = f.Tunnel.getRanger, m_strImageDirectoryPath = dir });
            Thread t = new Thread(delegate () { cap.CaptureTunnelDataEx(1, TunnelDataCaptureEx.eBoxType.VerifyCalibrationBox, null); }) { IsBackground = true };
            t.Start();
            byte[] image = Bmp(64);
            using (TcpClient first = Upload(cam.strDeviceIPAddr, image, image.Length / 2, false))
            {
                Upload(cam.strDeviceIPAddr, image, image.Length);
                Thread.Sleep(300);
            }
            PassBox();
            Assert.True(t.Join(30000));
            Assert.False(cap.TunnelDataCaptureSuccess);
            string strError;
            Assert.Equal(TunnelDataCaptureEx.eErrorCode.FinishConnectionFailed, cap.GetErrorStatus(out strError));
            Assert.Contains(cam.ComponentName, strError);
            Assert.True(cap.TunnelDataCaptureSuccess);
            Assert.Empty(cap.FirstBoxImageFileNameCollection);
            Assert.Equal(image.Length / 2, new FileInfo(dir + cam.ComponentName + "TestBox.bmp").Length);
        }

        Camera[] Cameras()
        {
            return f.Tunnel.TunnelComponentCollection.Values.OfType<Camera>().OrderBy(c => c.strDeviceIPAddr).ToArray();
        }

        static byte[] Bmp(int width)
        {
            using (Bitmap b = new Bitmap(width, 16))
            using (MemoryStream m = new MemoryStream())
            {
                b.SetPixel(width / 2, 8, Color.White);
                b.Save(m, ImageFormat.Bmp);
                return m.ToArray();
            }
        }

        // A camera connects from its own address to this PC's port 9950 and sends its image.
        static TcpClient Upload(string fromIp, byte[] data, int count, bool close = true)
        {
            for (DateTime end = DateTime.Now.AddSeconds(30); ; Thread.Sleep(100))
            {
                TcpClient c = new TcpClient(new IPEndPoint(IPAddress.Parse(fromIp), 0));
                try { c.Connect(SampleTunnel.Pc, 9950); }
                catch (SocketException) { c.Close(); Assert.True(DateTime.Now < end); continue; }
                c.GetStream().Write(data, 0, count);
                if (close) c.Close();
                return c;
            }
        }

        // The rangefinder's readings as a box passes: 20 before, 5 with the trigger bit, 20 after.
        static void PassBox()
        {
            Thread.Sleep(300);
            using (UdpClient u = new UdpClient())
                for (uint i = 0; i < 45; i++)
                {
                    uint[] v = { i * 10, 3000, unchecked((uint)-15000), 15000, (i >= 20 && i < 25) ? (uint)Ranger.eFocusDataCondition.kFocusDataConditionEncoderTrigger : 0, 1 << 16 };
                    byte[] b = new byte[25];
                    b[0] = 65;
                    for (int k = 0; k < 24; k++) b[1 + k] = (byte)(v[k / 4] >> (24 - 8 * (k % 4)));
                    u.Send(b, b.Length, SampleTunnel.Pc, 5000);
                    Thread.Sleep(2);
                }
        }

        static void SendDim(int type, string text)
        {
            byte[] t = Encoding.UTF8.GetBytes(text), b = new byte[27 + t.Length];
            b[14] = (byte)type;
            b[26] = (byte)t.Length;
            t.CopyTo(b, 27);
            using (UdpClient u = new UdpClient()) u.Send(b, b.Length, SampleTunnel.Pc, 10001);
        }

        static T Find<T>(Control root, string name) where T : Control { return (T)root.Controls.Find(name, true)[0]; }

        static void PumpUntil(Func<bool> done)
        {
            for (DateTime end = DateTime.Now.AddSeconds(40); !done(); Thread.Sleep(10))
            {
                Assert.True(DateTime.Now < end, "timed out");
                Application.DoEvents();
            }
        }

        // Mono runs every WindowsFormsSynchronizationContext on the thread that made the first one;
        // a thread of these tests keeps a message loop for it in case no other test made one.
        static readonly SynchronizationContext Ui = StartUi();

        static SynchronizationContext StartUi()
        {
            SynchronizationContext ctx = null;
            ManualResetEvent ready = new ManualResetEvent(false);
            new Thread(delegate () { ctx = new WindowsFormsSynchronizationContext(); ready.Set(); Application.Run(); }) { IsBackground = true }.Start();
            ready.WaitOne();
            return ctx;
        }

        internal static void OnUiThread(Action a)
        {
            Exception error = null;
            Ui.Send(delegate { try { a(); } catch (Exception e) { error = e; } }, null);
            if (error != null) ExceptionDispatchInfo.Capture(error).Throw();
        }
    }
}
