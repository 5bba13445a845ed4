/*
 * Drives the dimensioning, verify and capture code against one shared sample tunnel, feeding it
 * the traffic its devices would send: dimension results to port 10001, camera images over TCP to
 * port 9950 from each camera's address, and rangefinder readings to port 5000. SampleTunnel builds
 * the form and tunnel once for all tests of the class and shuts the tunnel down after them. Wizard
 * tests run on the UI thread and pump messages through PumpUntil while they wait; the listener and
 * capture tests run the program's code on their own threads and join them.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.AV6010.InstallApp;
using ZALDETIA.AV6010.PackageDimensioningWizard;
using ZALDETIA.AV6010.TunnelDataCapture;
using ZALDETIA.AV6010.VerifyTunnelCalibrationWizard;
using static CSharpTests.TestTunnel;
using Listener = ZALDETIA.AV6010.PkgDimResultsListener.PkgDimensionResultsListener;

namespace CSharpTests
{
    // The ranger sample tunnel built as the program's start-up builds it.
    public class SampleTunnel : IDisposable
    {
        public static readonly string Pc = TestTunnel.Pc(62);
        public AV6010Install Form;
        public Tunnel Tunnel;

        /// <summary>
        /// Form and tunnel are created inside OnUiThread, the thread the wizard tests also use for
        /// these controls.
        /// </summary>
        public SampleTunnel() { OnUiThread(delegate { Form = new AV6010Install(); Tunnel = Build(Form, Pc, Sample("ranger_tunnel")); }); }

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
                    Gui.Wizard.Wizard wiz = ShowWizard(w);
                    // Box 1 is typed as 12 x 9 x 4 and reported as "12.2 x 9.1 x 3.9" after a
                    // type-17 message; box 2 is reported with no spaces around x.
                    Measure(w, wiz, "1", "12", "9", "4", "12.2 x 9.1 x 3.9", true);
                    Measure(w, wiz, "2", "20", "10", "15", "20.3x10.2x15.4", false);
                    PumpUntil(() => wiz.Page.Name == "SummaryWizPg");
                    string s = Find<Label>(w, "lblSummaryInfo").Text;
                    // These four-decimal factors follow from the two boxes' typed and reported
                    // sizes; changing any size changes them.
                    Assert.Contains("Correction Correction Factors: DPI=1.0110, LPI=1.0164, Height=72.10 inches", s);
                    Assert.Contains("Computed Correction Factors: DPI=1.0153, LPI=1.0156, Height=71.85 inches", s);
                    // Splitting on the phrase and skipping the first part leaves one element per
                    // occurrence, so exactly one Height tolerance note is allowed, and the first
                    // "out of tolerance" of any kind must come after "Box #2".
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
            // Next starts the measurement; messages are sent only after the status label shows
            // Waiting.
            wiz.Next();
            PumpUntil(() => Find<Label>(w, "lblBox" + box + "MeasureStatus").Text.StartsWith("Waiting"));
            // The type-17 message must be passed over so that the type-18 result is the one taken.
            if (otherTypeFirst) SendDim(17, "30x30x30");
            SendDim(18, measured);
            // Returns once the wizard has left this box's measurement page.
            PumpUntil(() => wiz.Page.Name != "Box" + box + "MeasurementWizPg");
        }

        [Fact]
        public void DimensionListenerReadsPointDecimalsInAnyCultureAndFailsWithoutAValidResult()
        {
            // Each case pairs a reply, null meaning none is sent, with the error the listener must
            // report: "12.2x9.1" has two values instead of three, "12.2xABCx3.9" has one that is
            // not a number.
            foreach (Tuple<string, Listener.eErrorCode> k in new[] { Tuple.Create((string)null, Listener.eErrorCode.Timeout),
                Tuple.Create("12.2x9.1", Listener.eErrorCode.DimResultStringParamCount), Tuple.Create("12.2xABCx3.9", Listener.eErrorCode.ParamConversionError),
                Tuple.Create("12.50x8.00x4.25", Listener.eErrorCode.NoError) })
            {
                // A new listener for each case; the 1.5 s timeout ends the null case quickly with
                // Timeout.
                Listener l = new Listener(new Listener.RcvPkgDimMsgInputParams { m_hTunnel = f.Tunnel, m_nReceiveMsgTimeoutInMSec = 1500 });
                // A worker thread of a PC whose culture writes decimals with a comma.
                Thread t = new Thread(delegate () { l.ReceivePkgDimResultsMsg(null); }) { CurrentCulture = new System.Globalization.CultureInfo("de-DE") };
                // The reply is resent every 100 ms until the thread ends, since a single send
                // could come before the listener receives; with null, Join just waits out the
                // timeout.
                t.Start();
                while (k.Item1 != null && !t.Join(100)) SendDim(18, k.Item1);
                t.Join();
                string strError;
                Listener.eErrorCode code = l.GetErrorStatus(out strError);
                Assert.Equal(k.Item2, code);
                // A de-DE parse would take the point as a group separator and give 1250, so 12.5
                // shows the point was read as a decimal.
                if (code == Listener.eErrorCode.NoError) Assert.Equal(12.5, l.m_PkgDimensionResults.m_dPkgLengthInUserUnits);
            }

            // The wizard's Cancel while a box is measured.
            Listener c = new Listener(new Listener.RcvPkgDimMsgInputParams { m_hTunnel = f.Tunnel, m_nReceiveMsgTimeoutInMSec = 60000 });
            ManualResetEvent done = new ManualResetEvent(false);
            Listener.RcvPkgDimResultsMsgCompleteEventArgs result = null;
            c.RcvPkgDimResultsMsgCompleted += delegate (object s, Listener.RcvPkgDimResultsMsgCompleteEventArgs e) { result = e; done.Set(); };
            // Task 1 is cancelled after 500 ms, far inside the 60 s timeout, so completion within
            // 5 s can only come from the cancel.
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
                    Gui.Wizard.Wizard wiz = ShowWizard(w);
                    wiz.Next();  // the capture page starts the capture
                    // Cameras are ordered by address, so images[i] goes to the same camera whose
                    // file is compared below.
                    Camera[] cams = Cameras();
                    Upload("127.0.0.99", new byte[0], 0);  // a host that is no tunnel device
                    byte[][] images = new byte[cams.Length][];
                    for (int i = 0; i < cams.Length; i++)
                    {
                        // Widths 40, 41 and so on make each camera's bitmap different, so images
                        // swapped between cameras fail the byte comparison.
                        images[i] = Bmp(40 + i);
                        Upload(cams[i].strDeviceIPAddr, images[i], images[i].Length);
                    }
                    PassBox();
                    PumpUntil(() => wiz.Page.Name == "DisplayImagesWizPg");
                    // Paths join ImageDirectoryPathName, ComponentName and "TestBox.bmp" with no
                    // separator, so the directory name must end in one.
                    for (int i = 0; i < cams.Length; i++)
                        Assert.Equal(images[i], File.ReadAllBytes(w.ImageDirectoryPathName + cams[i].ComponentName + "TestBox.bmp"));
                    // 16 readings before the trigger, the triggered ones and the first after, 16 after.
                    Assert.Equal(16 + 5 + 16, File.ReadAllLines(w.ImageDirectoryPathName + "RangerTestBoxProfile.log").Length);
                    Button pause = Find<Button>(w, "btnPause"), resume = Find<Button>(w, "btnResume");
                    // Pause may be clicked only after 300 ms and once enabled; it must enable only
                    // Resume, and Resume swaps them back.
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
            // Capture runs on a background thread; the camera then opens one connection that sends
            // half its image and stays open while a second upload sends the whole image.
            Thread t = new Thread(delegate () { cap.CaptureTunnelDataEx(1, TunnelDataCaptureEx.eBoxType.VerifyCalibrationBox, null); }) { IsBackground = true };
            t.Start();
            byte[] image = Bmp(64);
            using (TcpClient first = Upload(cam.strDeviceIPAddr, image, image.Length / 2, false))
            {
                Upload(cam.strDeviceIPAddr, image, image.Length);
                // The sleep holds the first connection open while the second is taken; leaving the
                // using block closes it.
                Thread.Sleep(300);
            }
            PassBox();
            Assert.True(t.Join(30000));
            // Success reads false before GetErrorStatus and true after it, so these assertions
            // only hold in this order.
            Assert.False(cap.TunnelDataCaptureSuccess);
            string strError;
            Assert.Equal(TunnelDataCaptureEx.eErrorCode.FinishConnectionFailed, cap.GetErrorStatus(out strError));
            Assert.Contains(cam.ComponentName, strError);
            Assert.True(cap.TunnelDataCaptureSuccess);
            Assert.Empty(cap.FirstBoxImageFileNameCollection);
            // The file keeps the first upload's half image, so the second upload from the same
            // camera did not replace it, and no first-box image name is recorded.
            Assert.Equal(image.Length / 2, new FileInfo(dir + cam.ComponentName + "TestBox.bmp").Length);
        }

        Camera[] Cameras()
        {
            return f.Tunnel.TunnelComponentCollection.Values.OfType<Camera>().OrderBy(c => c.strDeviceIPAddr).ToArray();
        }

        /// <summary>
        /// Returns the BMP bytes of a width x 16 bitmap with one white pixel; the byte count grows
        /// with the width.
        /// </summary>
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
            // While the connection is refused the upload retries every 100 ms; after 30 s the
            // Assert fails the test.
            for (DateTime end = DateTime.Now.AddSeconds(30); ; Thread.Sleep(100))
            {
                // Binding to fromIp with port 0 makes the connection come from that address on a
                // free port, so the receiver sees the camera's address.
                TcpClient c = new TcpClient(new IPEndPoint(IPAddress.Parse(fromIp), 0));
                try { c.Connect(SampleTunnel.Pc, 9950); }
                catch (SocketException) { c.Close(); Assert.True(DateTime.Now < end); continue; }
                c.GetStream().Write(data, 0, count);
                // With close false the caller gets the open client and must dispose it.
                if (close) c.Close();
                return c;
            }
        }

        // The rangefinder's readings as a box passes: 20 before, 5 with the trigger bit, 20 after.
        static void PassBox()
        {
            Thread.Sleep(300);
            // Reading i carries 10 i as its first value; readings 20 to 24 carry the
            // encoder-trigger condition, the rest 0; 1 << 16 puts box 1 where RangerTests puts box
            // 7 with 7 << 16.
            for (uint i = 0; i < 45; i++, Thread.Sleep(2))
                Send(SampleTunnel.Pc, 5000, Focus(i * 10, 3000, unchecked((uint)-15000), 15000, (i >= 20 && i < 25) ? (uint)Ranger.eFocusDataCondition.kFocusDataConditionEncoderTrigger : 0, 1 << 16));
        }

        static void SendDim(int type, string text)
        {
            // 27 header bytes, all zero except the type at index 14 and the text length at index
            // 26, then the UTF-8 text; "12.2x9.1" gives 35 bytes with 8 at index 26.
            byte[] t = Encoding.UTF8.GetBytes(text), b = new byte[27 + t.Length];
            b[14] = (byte)type;
            b[26] = (byte)t.Length;
            t.CopyTo(b, 27);
            Send(SampleTunnel.Pc, 10001, b);
        }

        /// <summary>
        /// The condition is tested before each pump, so one already true returns at once; otherwise
        /// messages are pumped every 10 ms until it holds, failing with "timed out" after 40 s.
        /// </summary>
        static void PumpUntil(Func<bool> done)
        {
            for (DateTime end = DateTime.Now.AddSeconds(40); !done(); Thread.Sleep(10))
            {
                Assert.True(DateTime.Now < end, "timed out");
                Application.DoEvents();
            }
        }
    }
}
