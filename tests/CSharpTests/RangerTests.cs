/*
 * A background thread keeps sending one focus datagram every 20 ms while the wizard is driven on
 * the UI thread; the wizard opens only after the ranger has received the first one. The text
 * returned by ReceiveUpload is parsed as the configuration, and its mounting Z, yaw and left and
 * right operating range are checked, each written with a fixed number of decimals.
 */
using System;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Xunit;
using ZALDETIA.AV6010.InstallApp;
using ZALDETIA.AV6010.RangerInstallWizard;
using static CSharpTests.TestTunnel;

namespace CSharpTests
{
    // The RangeFinder wizard's job: live height and edges from the rangefinder's focus datagrams,
    // entries beyond the limits refused, Finish storing the pose and operating range in the
    // configuration uploaded to the tunnel.
    public class RangerTests
    {
        static readonly string Pc = TestTunnel.Pc(63);

        [Fact]
        public void WizardTakesLiveHeightAndEdgesAndFinishUploadsThem()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(ReceiveUpload(() => OnUiThread(RunWizard)));
            XmlElement rc = doc.DocumentElement["Ranger_Configuration"];
            Assert.Equal("73.500", rc["Mounting_Position"]["Offsets"].GetAttribute("Z"));
            Assert.Equal("180.00", rc["Mounting_Position"]["Angles"].GetAttribute("Yaw"));
            Assert.Equal("17.000", rc["Ranger_Operating_Range"].GetAttribute("Left"));
            Assert.Equal("18.500", rc["Ranger_Operating_Range"].GetAttribute("Right"));
        }

        static void RunWizard()
        {
            using (AV6010Install form = new AV6010Install())
            {
                Tunnel t = NewTunnel(form, Pc, Sample("ranger_tunnel"));
                Ranger ranger = AddRanger(t);
                Ranger.FocusDataEventArgs received = null;
                // Holds the latest datagram's args: the first ends the wait below and the last is
                // checked at the end.
                ranger.FocusDataRcvdEvent += (s, a) => received = a;

                // The rangefinder, pose Z 72 in, reads -1.5 in over the empty belt (two's
                // complement) and a target's edges at -17 and 18.5 in, box 7 at the scan line.
                uint trigger = (uint)Ranger.eFocusDataCondition.kFocusDataConditionEncoderTrigger;
                bool stop = false;
                Thread sender = new Thread(() =>
                {
                    // Sends until finally sets stop; i counts the readings.
                    for (uint i = 0; !stop; i++, Thread.Sleep(20))
                        Send(Pc, 5000, Focus(i, unchecked((uint)-1500), unchecked((uint)-17000), 18500, trigger, 7 << 16));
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
                    Gui.Wizard.Wizard wiz = ShowWizard(w);
                    Find<RadioButton>(w, "btnNonStdMount").Checked = true;
                    TextBox height = Find<TextBox>(w, "txtHeight");
                    height.Text = "30";
                    wiz.Next();
                    // On the mount page, Read Height replaces the typed 30 with 73.500, the pose Z
                    // of 72 minus the -1.5 read over the belt.
                    Assert.Equal("RFMountWizPg", wiz.Page.Name);
                    Find<Button>(w, "btnReadHeight").PerformClick();
                    Assert.Equal("73.500", height.Text);
                    wiz.Next();
                    TextBox right = Find<TextBox>(w, "txtRightEdge");
                    // 21 is typed, and after Next the page must be the ROI page, where teaching
                    // takes the live edges: left -17 shown as 17.000 and right 18.500 over the 21.
                    right.Text = "21";
                    wiz.Next();
                    Assert.Equal("RFConveyorROIWizPg", wiz.Page.Name);
                    Find<Button>(w, "btnTeachLeft").PerformClick();
                    Find<Button>(w, "btnTeachRight").PerformClick();
                    Assert.Equal("17.000", Find<TextBox>(w, "txtLeftEdge").Text);
                    Assert.Equal("18.500", right.Text);
                    wiz.Next();
                    // Two more Next calls end the wizard; DoEvents lets WizardClosed run and set
                    // finished.
                    wiz.Next();
                    Application.DoEvents();
                    Assert.True(finished);
                    // The box number comes from the upper 16 bits of 7 << 16.
                    Assert.Equal(7u, received.uBoxNumber);
                    Assert.Equal(trigger, received.uCondition);
                }
                finally
                {
                    // stop ends the sender loop, and Join waits for its last send before the
                    // ranger shuts down.
                    stop = true;
                    sender.Join();
                    ranger.Shutdown();
                }
            }
        }
    }
}
