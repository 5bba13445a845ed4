using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Xunit;
using ZALDETIA.AV6010.InstallApp;
using ZALDETIA.AV6010.RangerInstallWizard;

namespace CSharpTests
{
    // The RangeFinder wizard's job: live height and edges from the rangefinder's focus datagrams,
    // entries beyond the limits refused, Finish storing the pose and operating range in the
    // configuration uploaded to the tunnel.
    public class RangerTests
    {
        // A loopback address of this PC of the ranger's own, so its port 5000 is apart from the
        // other tests' rangers on 127.0.0.1.
        const string PcAddress = "127.0.0.34";
        const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;

        [Fact]
        public void WizardTakesLiveHeightAndEdgesAndFinishUploadsThem()
        {
            TcpListener ftp = new TcpListener(IPAddress.Loopback, 21);
            ftp.Start();
            string uploaded = null;
            Thread server = new Thread(() => uploaded = ReceiveUpload(ftp));
            server.Start();
            Exception error = null;
            Thread ui = new Thread(() => { try { RunWizard(); } catch (Exception e) { error = e; } });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            ui.Join();
            ftp.Stop();
            server.Join();
            if (error != null) ExceptionDispatchInfo.Capture(error).Throw();

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(uploaded);
            XmlElement rc = doc.DocumentElement["Ranger_Configuration"];
            Assert.Equal("73.500", rc["Mounting_Position"]["Offsets"].GetAttribute("Z"));
            Assert.Equal("180.00", rc["Mounting_Position"]["Angles"].GetAttribute("Yaw"));
            Assert.Equal("17.000", rc["Ranger_Operating_Range"].GetAttribute("Left"));
            Assert.Equal("18.500", rc["Ranger_Operating_Range"].GetAttribute("Right"));
        }

        static void RunWizard([CallerFilePath] string here = "")
        {
            using (AV6010Install form = new AV6010Install())
            {
                Tunnel t = new Tunnel(form);
                typeof(Tunnel).GetField("m_strLocalIPAddr", Private).SetValue(t, PcAddress);
                typeof(AV6010Install).GetField("m_hTunnel", Private).SetValue(form, t);
                typeof(Tunnel).GetMethod("LoadTunnelParameterDoc", Private).Invoke(t, new object[] {
                    Path.Combine(Path.GetDirectoryName(here), "..", "..", "stubs", "tunnel", "ranger_tunnel", "xml", "leapfrog_configuration.xml") });
                Ranger ranger = new Ranger(t);
                ranger.initialize();
                t.TunnelComponentCollection.Add(ranger.ComponentName, ranger);
                Ranger.FocusDataEventArgs received = null;
                ranger.FocusDataRcvdEvent += (s, a) => received = a;

                // The rangefinder, pose Z 72 in, reads -1.5 in over the empty belt (two's
                // complement) and a target's edges at -17 and 18.5 in, box 7 at the scan line.
                uint trigger = (uint)Ranger.eFocusDataCondition.kFocusDataConditionEncoderTrigger;
                bool stop = false;
                Thread sender = new Thread(() =>
                {
                    using (UdpClient u = new UdpClient())
                        for (uint i = 0; !stop; i++, Thread.Sleep(20))
                        {
                            uint[] v = { i, unchecked((uint)-1500), unchecked((uint)-17000), 18500, trigger, 7 << 16 };
                            byte[] b = new byte[25];
                            b[0] = 65;
                            for (int k = 0; k < 24; k++) b[1 + k] = (byte)(v[k / 4] >> (24 - 8 * (k % 4)));
                            u.Send(b, b.Length, PcAddress, 5000);
                        }
                });
                sender.Start();
                try
                {
                    // The listener runs on a pool thread, which may start late under load.
                    for (DateTime end = DateTime.Now.AddSeconds(60); received == null; Thread.Sleep(20))
                        Assert.True(DateTime.Now < end, "no focus data received");
                    bool finished = false;
                    RangerWizardForm w = new RangerWizardForm(form, ranger);
                    w.WizardClosed += (s, e) => finished = e.m_bWizardFinished;
                    w.Show();
                    Gui.Wizard.Wizard wiz = Find<Gui.Wizard.Wizard>(w, "wizard1");
                    wiz.Next();
                    Find<RadioButton>(w, "btnNonStdMount").Checked = true;
                    TextBox height = Find<TextBox>(w, "txtHeight");
                    height.Text = "30";
                    wiz.Next();
                    Assert.Equal("RFMountWizPg", wiz.Page.Name);
                    Find<Button>(w, "btnReadHeight").PerformClick();
                    Assert.Equal("73.500", height.Text);
                    wiz.Next();
                    TextBox right = Find<TextBox>(w, "txtRightEdge");
                    right.Text = "21";
                    wiz.Next();
                    Assert.Equal("RFConveyorROIWizPg", wiz.Page.Name);
                    Find<Button>(w, "btnTeachLeft").PerformClick();
                    Find<Button>(w, "btnTeachRight").PerformClick();
                    Assert.Equal("17.000", Find<TextBox>(w, "txtLeftEdge").Text);
                    Assert.Equal("18.500", right.Text);
                    wiz.Next();
                    wiz.Next();
                    Application.DoEvents();
                    Assert.True(finished);
                    Assert.Equal(7u, received.uBoxNumber);
                    Assert.Equal(trigger, received.uCondition);
                }
                finally
                {
                    stop = true;
                    sender.Join();
                    ranger.Shutdown();
                }
            }
        }

        static T Find<T>(Control root, string name) where T : Control { return (T)root.Controls.Find(name, true)[0]; }

        // The tunnel's FTP server for one upload to this PC: returns the file stored.
        static string ReceiveUpload(TcpListener ftp)
        {
            string file = null;
            try
            {
                using (TcpClient c = ftp.AcceptTcpClient())
                {
                    c.ReceiveTimeout = 20000;
                    StreamReader r = new StreamReader(c.GetStream());
                    StreamWriter w = new StreamWriter(c.GetStream()) { AutoFlush = true, NewLine = "\r\n" };
                    TcpListener data = null;
                    w.WriteLine("220 tunnel");
                    for (string line; (line = r.ReadLine()) != null; )
                    {
                        string cmd = line.Split(' ')[0].ToUpperInvariant();
                        if (cmd == "USER") w.WriteLine("331 password");
                        else if (cmd == "PASS") w.WriteLine("230 logged in");
                        else if (cmd == "PWD") w.WriteLine("257 \"/\"");
                        else if (cmd == "PASV")
                        {
                            data = new TcpListener(IPAddress.Loopback, 0);
                            data.Start();
                            int p = ((IPEndPoint)data.LocalEndpoint).Port;
                            w.WriteLine("227 Passive (127,0,0,1," + (p >> 8) + "," + (p & 255) + ")");
                        }
                        else if (cmd == "STOR")
                        {
                            w.WriteLine("150 send");
                            using (TcpClient d = data.AcceptTcpClient()) file = new StreamReader(d.GetStream()).ReadToEnd();
                            data.Stop();
                            w.WriteLine("226 stored");
                        }
                        else if (cmd == "QUIT") { w.WriteLine("221 bye"); break; }
                        else w.WriteLine("200 ok");
                    }
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            return file;
        }
    }
}
