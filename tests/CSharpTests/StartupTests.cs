using System;
using System.Collections;
using System.IO;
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

namespace CSharpTests
{
    [CollectionDefinition("Start-up", DisableParallelization = true)]
    public class StartupCollection { }

    // Start-up paths of the install program: configuration into components and back, heartbeats,
    // tunnel address setting. Alone, as their dialogs share the one UI thread.
    [Collection("Start-up")]
    public class StartupTests
    {
        static Control ui;

        // The runner reads no config file of this assembly, so the tunnel address setting is
        // pointed at this machine before any test touches Tunnel. Mono posts every
        // WindowsFormsSynchronizationContext callback to the thread that first made one, so
        // one lasting UI thread, made first, runs all the form work, as the program's own does.
        [ModuleInitializer]
        internal static void PointTunnelAtThisMachine()
        {
            Type settings = typeof(Tunnel).Assembly.GetType("ZALDETIA.AV6010.InstallApp.Properties.Settings");
            ((System.Configuration.SettingsBase)settings.GetProperty("Default").GetValue(null))["TunnelIPAddress"] = "127.0.0.1";
            ManualResetEvent ready = new ManualResetEvent(false);
            Thread t = new Thread(() =>
            {
                SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                ui = new Control();
                ui.CreateControl();
                ready.Set();
                Application.Run();
            }) { IsBackground = true };
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            ready.WaitOne();
        }

        static void OnUiThread(Action action)
        {
            Exception error = null;
            ui.Invoke((MethodInvoker)delegate { try { action(); } catch (Exception e) { error = e; } });
            if (error != null) ExceptionDispatchInfo.Capture(error).Throw();
        }

        static string Sample(string tunnel, [CallerFilePath] string here = "")
        {
            return Path.Combine(Path.GetDirectoryName(here), "..", "..", "stubs", "tunnel", tunnel, "xml", "leapfrog_configuration.xml");
        }

        static object Call(Tunnel t, string name, params object[] args)
        {
            return typeof(Tunnel).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(t, args);
        }

        // This PC's address: Tunnel.initialize asks Abort/Retry/Ignore here (no 192.168.0.x
        // interface), so a loopback address is set directly; one of this process alone, which no
        // tunnel stand-in or other test run sends to.
        static readonly int id = System.Diagnostics.Process.GetCurrentProcess().Id;
        static readonly string Pc = "127.61." + (id / 250 % 250) + "." + (id % 250 + 2);

        static Tunnel NewTunnel(AV6010Install form)
        {
            Tunnel t = new Tunnel(form);
            typeof(Tunnel).GetField("m_strLocalIPAddr", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(t, Pc);
            return t;
        }

        static byte[] Beat(int size, int macAt, string mac, string ip)
        {
            byte[] b = new byte[size];
            Encoding.ASCII.GetBytes(mac).CopyTo(b, macAt);
            Encoding.ASCII.GetBytes(ip).CopyTo(b, macAt + 18);
            return b;
        }

        static void Send(params byte[][] beats)
        {
            using (UdpClient udp = new UdpClient())
                foreach (byte[] b in beats) udp.Send(b, b.Length, Pc, 10002);
        }

        // Loads a configuration and builds the components while the devices' heartbeats arrive:
        // the rangefinder (if any) as 192.168.0.40, camera N as 127.0.0.(N+1).
        static Tunnel Start(AV6010Install form, string xmlPath, XmlNodeList cameras, bool ranger)
        {
            Tunnel t = NewTunnel(form);
            Assert.Equal(0, Call(t, "LoadTunnelParameterDoc", xmlPath));
            ArrayList beats = new ArrayList();
            if (ranger) beats.Add(Beat(69, 1, "00-0E-13-00-00-01", "192.168.0.40"));
            for (int i = 0; i < cameras.Count; i++)
                beats.Add(Beat(191, 60, cameras[i]["Network"].GetAttribute("MAC_ID"), "127.0.0." + (i + 2)));
            bool stop = false;
            Thread sender = new Thread(() => { for (int i = 0; i < 50 && !stop; i++) { Send((byte[][])beats.ToArray(typeof(byte[]))); Thread.Sleep(200); } });
            sender.Start();
            int rc = t.CreateTunnelComponents();
            stop = true;
            sender.Join();
            Assert.Equal(0, rc);
            return t;
        }

        [Theory]
        [InlineData("ranger_tunnel")]
        [InlineData("lightcurtain_tunnel")]
        public void ConfigurationBuildsComponentsAndSurvivesSave(string tunnel)
        {
            XmlDocument orig = new XmlDocument { PreserveWhitespace = true };
            orig.Load(Sample(tunnel));
            XmlElement sys = orig.DocumentElement["System_Configuration"];
            XmlNodeList cameras = orig.DocumentElement.SelectNodes("Camera_Configuration");
            bool ranger = tunnel == "ranger_tunnel";
            OnUiThread(() =>
            {
                using (AV6010Install form = new AV6010Install())
                {
                    Tunnel first = Start(form, Sample(tunnel), cameras, ranger);
                    Assert.Equal(sys.GetAttribute("Name"), first.TunnelName);
                    Assert.Equal(cameras.Count, first.NbrOfCamerasInTunnel);
                    Assert.Equal(ranger, first.IsRangeFinderTheTunnelFocusSource());
                    Assert.Equal(ranger, first.getRanger != null);
                    Assert.Equal(!ranger, first.getLightCurtain != null);
                    Assert.NotNull(first.getPhotoeye);
                    if (ranger)
                    {
                        Assert.True(first.getRanger.HasIPAddressBeenAssignedToDevice);
                        Assert.Equal("00-0E-13-00-00-01", first.getRanger.getTunnelDeviceMACID);
                        first.getRanger.OperatingRangeLeftInInches = 12.5;
                    }
                    else first.getLightCurtain.DistanceToPhotoeyeInUserUnits = 7.25;
                    double belt = first.getConveyor.ConveyorBeltWidthInInches;
                    first.getConveyor.ConveyorBeltWidthInInches = belt + 1;
                    first.getPhotoeye.PhotoeyeDebounceDistanceInUserUnits = 0.75;
                    Camera cam1 = (Camera)first.TunnelComponentCollection[cameras[0].Attributes["Name"].Value];
                    TunnelDevicePose pose = cam1.getDevicePose();
                    pose.m_dZ += 1.5;
                    cam1.updateDevicePose(pose);
                    Assert.Equal(0, Call(first, "SaveTunnelParameterDocToDisk", true));
                    first.Shutdown();

                    Tunnel second = Start(form, first.strLocalXMLParameterFileWithPath, cameras, ranger);
                    try
                    {
                        XmlDocument saved = second.TunnelParameterXMLDoc;
                        Assert.Equal(sys["Dimensioning_Settings"].OuterXml, saved.DocumentElement["System_Configuration"]["Dimensioning_Settings"].OuterXml);
                        Assert.Equal(sys["Dimensioning_Settings"]["Dimensioning"].GetAttribute("Enabled") == "1", second.getConveyor.IsADimensioningTunnel);
                        Assert.Equal(belt + 1, second.getConveyor.ConveyorBeltWidthInInches, 3);
                        Assert.Equal(0.75, second.getPhotoeye.PhotoeyeDebounceDistanceInUserUnits, 3);
                        if (ranger) Assert.Equal(12.5, second.getRanger.OperatingRangeLeftInInches, 3);
                        else Assert.Equal(7.25, second.getLightCurtain.DistanceToPhotoeyeInUserUnits, 3);
                        XmlNodeList savedCameras = saved.DocumentElement.SelectNodes("Camera_Configuration");
                        for (int i = 0; i < cameras.Count; i++)
                        {
                            XmlElement c = (XmlElement)cameras[i];
                            Camera cam = (Camera)second.TunnelComponentCollection[c.GetAttribute("Name")];
                            Assert.Equal(c["Network"].GetAttribute("MAC_ID"), cam.getTunnelDeviceMACID);
                            Assert.Equal("127.0.0." + (i + 2), cam.strDeviceIPAddr);
                            Assert.Equal(Convert.ToDouble(c["Host_Message"].GetAttribute("TransmitPoint")), cam.HostMsgTransmitPtInInches, 3);
                            if (i > 0) Assert.Equal(c.OuterXml, savedCameras[i].OuterXml);
                        }
                        double z = Convert.ToDouble(((XmlElement)cameras[0])["Mounting_Position"]["Offsets"].GetAttribute("Z"));
                        Assert.Equal(z + 1.5, ((Camera)second.TunnelComponentCollection[cameras[0].Attributes["Name"].Value]).getDevicePose().m_dZ, 3);
                    }
                    finally { second.Shutdown(); }
                }
            });
        }

        [Fact]
        public void HeartbeatListenerKeepsFirstBeatOfEachDeviceAndDropsOtherSizes()
        {
            OnUiThread(() =>
            {
                using (AV6010Install form = new AV6010Install())
                {
                    Tunnel t = NewTunnel(form);
                    TunnelStatusMessageListner listener = new TunnelStatusMessageListner(t);
                    bool done = false;
                    listener.TunnelStatusMessageCompleted += (s, e) => done = true;
                    Hashtable macs = new Hashtable();
                    listener.CreateDeviceMACIDCollectionAsync(ref macs, Guid.NewGuid());
                    for (int i = 0; i < 20; i++) { Thread.Sleep(50); Application.DoEvents(); }
                    Send(Beat(69, 1, "00-0E-13-00-00-07", "192.168.0.40"),
                         Beat(200, 60, "02-1A-6C-00-0B-01", "127.0.0.2"),
                         Beat(191, 60, "02-1A-6C-00-0B-01", "127.0.0.9"),
                         Beat(100, 60, "02-1A-6C-00-0B-09", "127.0.0.3"),
                         Beat(70, 1, "00-0E-13-00-00-08", "192.168.0.40"));
                    while (!done) { Thread.Sleep(50); Application.DoEvents(); }
                    Assert.Equal(2, macs.Count);
                    Assert.Equal("192.168.0.40", macs["00-0E-13-00-00-07"]);
                    Assert.Equal("127.0.0.2", macs["02-1A-6C-00-0B-01"]);

                    // The rangefinder takes any 00-0E-13 MAC, but an address only when it is the
                    // one it expects.
                    Assert.Equal(0, Call(t, "LoadTunnelParameterDoc", Sample("ranger_tunnel")));
                    Ranger ranger = new Ranger(t);
                    ranger.initialize();
                    try
                    {
                        Assert.True(ranger.TryAssignIPAddressToDevice("00-0E-13-00-00-05", "192.168.0.41"));
                        Assert.False(ranger.HasIPAddressBeenAssignedToDevice);
                        Assert.False(ranger.TryAssignIPAddressToDevice("02-1A-6C-00-0B-01", "192.168.0.40"));
                        Assert.False(ranger.HasIPAddressBeenAssignedToDevice);
                    }
                    finally { ranger.Shutdown(); }
                }
            });
        }

        [Fact]
        public void TunnelAddressComesFromTheSetting()
        {
            Assert.Equal("ftp://127.0.0.1/xml/", Tunnel.strFTPGetXMLFileDirPath);
            Assert.Equal("ftp://127.0.0.1/update/", Tunnel.strFTPPutXMLFileDirPath);
            OnUiThread(() =>
            {
                using (AV6010Install form = new AV6010Install())
                    Assert.Equal("127.0.0.1", new Tunnel(form).TunnelDHCPServerIPAddr);
            });
        }
    }
}

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}
