/*
 * For each sample, a tunnel is built from the configuration, one value per component kind is
 * changed and saved, and a second tunnel built from the saved file must return those values and
 * leave untouched sections unchanged. The heartbeat test feeds five beats to the listener and
 * checks which MAC to address pairs it keeps, then tries addresses on a new rangefinder. The last
 * test checks the static FTP paths and the tunnel's DHCP address. Each body runs through
 * OnUiThread.
 */
using System;
using System.Collections;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Xunit;
using ZALDETIA.AV6010.InstallApp;
using static CSharpTests.TestTunnel;

namespace CSharpTests
{
    [CollectionDefinition("Start-up", DisableParallelization = true)]
    public class StartupCollection { }

    // Start-up paths of the install program: configuration into components and back, heartbeats,
    // tunnel address setting. Alone, as their dialogs share the one UI thread.
    [Collection("Start-up")]
    public class StartupTests
    {
        static readonly string Pc = TestTunnel.Pc(61);

        [Theory]
        [InlineData("ranger_tunnel")]
        [InlineData("lightcurtain_tunnel")]
        public void ConfigurationBuildsComponentsAndSurvivesSave(string tunnel)
        {
            // With whitespace preserved, OuterXml keeps the original text, so the comparisons with
            // the saved file are exact.
            XmlDocument orig = new XmlDocument { PreserveWhitespace = true };
            orig.Load(Sample(tunnel));
            XmlElement sys = orig.DocumentElement["System_Configuration"];
            XmlNodeList cameras = orig.DocumentElement.SelectNodes("Camera_Configuration");
            // The ranger sample uses a rangefinder as focus source and has no light curtain, the
            // other the reverse; both have a photoeye.
            bool ranger = tunnel == "ranger_tunnel";
            OnUiThread(() =>
            {
                using (AV6010Install form = new AV6010Install())
                {
                    Tunnel first = Build(form, Pc, Sample(tunnel));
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
                    // The belt width rises by 1 and must come back as belt + 1 to 3 decimals.
                    first.getConveyor.ConveyorBeltWidthInInches = belt + 1;
                    // Setting a value to what it is keeps the belt width's pending save.
                    first.getConveyor.TachometerNamePlateResolutionInCountsPerInch = first.getConveyor.TachometerNamePlateResolutionInCountsPerInch;
                    Assert.True(first.getConveyor.SaveRequired);
                    first.getPhotoeye.PhotoeyeDebounceDistanceInUserUnits = 0.75;
                    // The first camera in document order; its Z rises by 1.5, so its element is
                    // left out of the exact XML comparison (i > 0).
                    Camera cam1 = (Camera)first.TunnelComponentCollection[cameras[0].Attributes["Name"].Value];
                    TunnelDevicePose pose = cam1.getDevicePose();
                    pose.m_dZ += 1.5;
                    cam1.updateDevicePose(pose);
                    // 0 means saved; the first tunnel is shut down before the second is built from
                    // the saved path with the same form and address.
                    Assert.Equal(0, Call(first, "SaveTunnelParameterDocToDisk", true));
                    first.Shutdown();

                    Tunnel second = Build(form, Pc, first.strLocalXMLParameterFileWithPath);
                    try
                    {
                        XmlDocument saved = second.TunnelParameterXMLDoc;
                        // Dimensioning settings must come back exactly, and an Enabled attribute
                        // of "1" must make the tunnel a dimensioning one.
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
                        // The saved Z must be the original plus 1.5 to 3 decimals, e.g. 74 read
                        // back as 75.5.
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
                    Tunnel t = NewTunnel(form, Pc, Sample("ranger_tunnel"));
                    TunnelStatusMessageListner listener = new TunnelStatusMessageListner(t);
                    bool done = false;
                    listener.TunnelStatusMessageCompleted += (s, e) => done = true;
                    Hashtable macs = new Hashtable();
                    listener.CreateDeviceMACIDCollectionAsync(ref macs, Guid.NewGuid());
                    // Collection starts asynchronously; a second of pumping, 20 times 50 ms, comes
                    // before the beats are sent.
                    for (int i = 0; i < 20; i++) { Thread.Sleep(50); Application.DoEvents(); }
                    Send(Pc, 10002, Beat(69, 1, "00-0E-13-00-00-07", "192.168.0.40"),
                         Beat(200, 60, "02-1A-6C-00-0B-01", "127.0.0.2"),
                         Beat(191, 60, "02-1A-6C-00-0B-01", "127.0.0.9"),
                         Beat(100, 60, "02-1A-6C-00-0B-09", "127.0.0.3"),
                         Beat(70, 1, "00-0E-13-00-00-08", "192.168.0.40"));
                    // Pumps until the completion event, with no time limit.
                    while (!done) { Thread.Sleep(50); Application.DoEvents(); }
                    Assert.Equal(2, macs.Count);
                    Assert.Equal("192.168.0.40", macs["00-0E-13-00-00-07"]);
                    Assert.Equal("127.0.0.2", macs["02-1A-6C-00-0B-01"]);

                    // The rangefinder takes any 00-0E-13 MAC, but an address only when it is the
                    // one it expects.
                    Ranger ranger = new Ranger(t);
                    ranger.initialize();
                    try
                    {
                        // The call returns true for the 00-0E-13 MAC, yet no address counts as
                        // assigned.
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
