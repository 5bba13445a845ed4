using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.AV6010.AutoCalibrateInstallWizard;
using ZALDETIA.AV6010.InstallApp;

namespace CSharpTests
{
    // The process has one scan-row receiver for all cameras, so these tests run alone.
    [CollectionDefinition("Camera calibration", DisableParallelization = true)]
    public class CameraCalibrationCollection { }

    // Top camera focus distances and the tunnel auto-calibration through the program's own code,
    // against the camera and pose stand-ins in this process.
    [Collection("Camera calibration")]
    public class CameraCalibrationTests
    {
        // This PC's address for the tests: the camera stand-in streams its rows to port 4001 here,
        // apart from a running program's.
        const string Pc = "127.0.0.62";
        const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;

        // The runner loads a shadow copy of the program; its native stand-ins go beside it.
        static CameraCalibrationTests()
        {
            string from = Path.GetDirectoryName(new Uri(typeof(Camera).Assembly.CodeBase).LocalPath);
            string to = Path.GetDirectoryName(typeof(Camera).Assembly.Location);
            foreach (string dll in new[] { "iMX31Interface.dll", "FocusQualityTool.dll", "CameraPoseUtility.dll" })
                if (from != to) File.Copy(Path.Combine(from, dll), Path.Combine(to, dll), true);
        }

        static Tunnel NewTunnel(AV6010Install form, [CallerFilePath] string here = "")
        {
            Tunnel t = new Tunnel(form);
            typeof(Tunnel).GetField("m_strLocalIPAddr", Private).SetValue(t, Pc);
            typeof(Tunnel).GetMethod("LoadTunnelParameterDoc", Private).Invoke(t, new object[] {
                Path.Combine(Path.GetDirectoryName(here), "..", "..", "stubs", "tunnel", "ranger_tunnel", "xml", "leapfrog_configuration.xml") });
            return t;
        }

        static Camera AddCamera(Tunnel t, int number)
        {
            Camera cam = new Camera(t, number);
            Assert.Equal(0, cam.initialize());
            t.TunnelComponentCollection.Add(cam.ComponentName, cam);
            return cam;
        }

        static CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs Measure(Camera cam, bool bCancel)
        {
            CameraFocusDistanceMeasurement m = new CameraFocusDistanceMeasurement(cam);
            CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs result = null;
            ManualResetEvent done = new ManualResetEvent(false);
            m.FocusMeasurementCompleted += (s, a) => { result = a; done.Set(); };
            Guid id = Guid.NewGuid();
            m.MeasureObjectFocalDistanceAsync(8.0, id);
            if (bCancel) m.CancelAsync(id);
            Assert.True(done.WaitOne(120000));
            return result;
        }

        [Fact]
        public void FocusMeasurementFindsEachBoxAtItsTargetDistanceAndStopsOnCancel()
        {
            string targets = Path.GetTempFileName();
            Environment.SetEnvironmentVariable("CAMERA_TARGET_DISTANCE_FILE", targets);
            using (AV6010Install form = new AV6010Install())
            {
                Tunnel t = NewTunnel(form);
                Camera cam = AddCamera(t, 2);
                Assert.True(cam.TryAssignIPAddressToDevice(cam.getTunnelDeviceMACID, "127.0.0.3"));
                cam.initializeCameraInterface();
                cam.SetupCameraToMultiCastImageData();
                try
                {
                    // Boxes of 8 and 16 in under the Top camera (Z 74 in, 10 degrees); the fine
                    // search steps 0.4 in.
                    foreach (double target in new[] { 67.02, 58.89 })
                    {
                        File.WriteAllText(targets, "127.0.0.3 " + target.ToString(CultureInfo.InvariantCulture) + "\n");
                        CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs r = Measure(cam, false);
                        Assert.Equal(0, r.Status);
                        Assert.InRange(r.ObjectDistanceInInches, target - 0.4, target + 0.4);
                    }
                    CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs cancelled = Measure(cam, true);
                    Assert.True(cancelled.Cancelled);
                    Assert.Equal(-100, cancelled.Status);
                }
                finally
                {
                    cam.StopCameraMultiCastOfImageData();
                    t.Shutdown();
                    File.Delete(targets);
                }
            }
        }

        [Fact]
        public void AutoCalibrationInputIsComputedAndEveryCameraPoseReadBack()
        {
            using (AV6010Install form = new AV6010Install())
            {
                Tunnel t = NewTunnel(form);
                Ranger ranger = new Ranger(t);
                ranger.initialize();
                t.TunnelComponentCollection.Add(ranger.ComponentName, ranger);
                typeof(Tunnel).GetField("m_hRanger", Private).SetValue(t, ranger);
                Conveyor belt = new Conveyor(t, "Conveyor");
                belt.initialize();
                t.TunnelComponentCollection.Add(belt.ComponentName, belt);
                typeof(Tunnel).GetField("m_hConveyor", Private).SetValue(t, belt);
                typeof(Tunnel).GetField("m_nNbrOfCamerasInTunnel", Private).SetValue(t, 7);
                typeof(Tunnel).GetField("m_nNbrOfRangersInTunnel", Private).SetValue(t, 1);
                for (int n = 1; n <= 7; n++)
                {
                    Camera cam = AddCamera(t, n);
                    cam.m_arrAutoCalibrationDataFilenames[0] = cam.ComponentName + "FirstBox.bmp";
                    cam.m_arrAutoCalibrationDataFilenames[1] = cam.ComponentName + "SecondBox.bmp";
                }
                ranger.m_arrAutoCalibrationDataFilenames[0] = "RangerFirstBoxProfile.log";
                ranger.m_arrAutoCalibrationDataFilenames[1] = "RangerSecondBoxProfile.log";
                try
                {
                    using (AutoCalibrateWizard w = new AutoCalibrateWizard(form, t))
                    {
                        Assert.Equal(0, typeof(AutoCalibrateWizard).GetMethod("WriteAutoCalibInputParameterFile", Private).Invoke(w, null));
                        string input = (string)typeof(AutoCalibrateWizard).GetField("m_strParameterFileNameWithPath", Private).GetValue(w);
                        string[] lines = File.ReadAllLines(input);
                        Assert.Equal(new[] { "AutoCalibResults.txt", "270000", "7", "1" }, new[] { lines[1], lines[2], lines[3], lines[4] });
                        int box1 = Array.IndexOf(lines, "8.00, 8.00, 8.00");
                        Assert.Equal(new[] { "RangerFirstBoxProfile.log", "12.00, 12.00, 12.00", "RangerSecondBoxProfile.log" }, new[] { lines[box1 + 1], lines[box1 + 9], lines[box1 + 10] });
                        for (int i = 0; i < 7; i++)
                            Assert.Equal(lines[box1 + 2 + i].Replace("First", "Second"), lines[box1 + 11 + i]);

                        ComputeCameraPose pose = new ComputeCameraPose();
                        int nProgress = 0;
                        ComputeCameraPose.ComputePoseCompletedEventArgs end = null;
                        ManualResetEvent done = new ManualResetEvent(false);
                        pose.PoseProgressChange += a => Interlocked.Increment(ref nProgress);
                        pose.ComputePoseCompleted += (s, a) => { end = a; done.Set(); };
                        pose.DoCameraPoseCalculationAsync(input, Guid.NewGuid());
                        Assert.True(done.WaitOne(60000));
                        Assert.Null(end.Error);
                        Assert.True(SpinWait.SpinUntil(() => nProgress > 0, 5000));

                        // The summary page reads the results back as each camera's device pose.
                        typeof(AutoCalibrateWizard).GetMethod("AutoCalibUserSummaryWizPg_ShowFromNext", Private).Invoke(w, new object[] { null, EventArgs.Empty });
                        Assert.True((bool)typeof(AutoCalibrateWizard).GetField("m_bAutoCalUtilityDataValid", Private).GetValue(w));
                        ListView list = (ListView)typeof(AutoCalibrateWizard).GetField("userSummaryListView", Private).GetValue(w);
                        Assert.Equal(7, list.Items.Count);
                        foreach (ListViewItem item in list.Items)
                        {
                            TunnelDevicePose p = ((Camera)t.TunnelComponentCollection[item.Text]).getDevicePose();
                            Assert.Equal(new[] { p.m_dX.ToString("0.00"), p.m_dZ.ToString("0.00"), p.m_dPitch.ToString("0.00") },
                                         new[] { item.SubItems[1].Text, item.SubItems[2].Text, item.SubItems[3].Text });
                        }
                    }
                }
                finally { t.Shutdown(); }
            }
        }
    }
}
