/*
 * The focus test aims the camera at one target per pass: the file named in
 * CAMERA_TARGET_DISTANCE_FILE is rewritten, a measurement is run, and its distance, status and
 * output files are checked; a third measurement is cancelled at once. The auto-calibration test
 * fills a tunnel with a ranger, a conveyor and seven cameras and writes the input file through the
 * wizard's method. It then runs the pose computation asynchronously on that file and calls the
 * summary page handler, whose list must match each camera's pose. Both tests wait on a
 * ManualResetEvent set by the completion handler and shut the tunnel down in finally.
 */
using System;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.AV6010.AutoCalibrateInstallWizard;
using ZALDETIA.AV6010.InstallApp;
using static CSharpTests.TestTunnel;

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
        // This PC's address: the camera stand-in streams its rows to port 4001 here.
        static readonly string Pc = TestTunnel.Pc(64);

        /// <summary>
        /// Requires initialize to return 0, then registers the camera under its ComponentName, the
        /// key by which the summary check below looks cameras up again.
        /// </summary>
        static Camera AddCamera(Tunnel t, int number)
        {
            Camera cam = new Camera(t, number);
            Assert.Equal(0, cam.initialize());
            t.TunnelComponentCollection.Add(cam.ComponentName, cam);
            return cam;
        }

        /// <summary>
        /// Starts one asynchronous measurement at 8.0 under a fresh id and blocks until
        /// FocusMeasurementCompleted fires. The handler stores the args before setting the event,
        /// so the returned value is the one the handler saw. With bCancel, cancellation is
        /// requested for the same id right after the start.
        /// </summary>
        static CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs Measure(Camera cam, bool bCancel)
        {
            CameraFocusDistanceMeasurement m = new CameraFocusDistanceMeasurement(cam);
            CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs result = null;
            ManualResetEvent done = new ManualResetEvent(false);
            m.FocusMeasurementCompleted += (s, a) => { result = a; done.Set(); };
            Guid id = Guid.NewGuid();
            m.MeasureObjectFocalDistanceAsync(8.0, id);
            if (bCancel) m.CancelAsync(id);
            // WaitOne gives false after 120000 ms, so a measurement that never completes fails the
            // test instead of hanging it.
            Assert.True(done.WaitOne(120000));
            return result;
        }

        [Fact]
        public void FocusMeasurementFindsEachBoxAtItsTargetDistanceAndStopsOnCancel()
        {
            string targets = Path.GetTempFileName();
            // The variable must be set before any measurement; each pass below rewrites the file
            // it names.
            Environment.SetEnvironmentVariable("CAMERA_TARGET_DISTANCE_FILE", targets);
            using (AV6010Install form = new AV6010Install())
            {
                Tunnel t = NewTunnel(form, Pc, Sample("ranger_tunnel"));
                Camera cam = AddCamera(t, 2);
                Assert.True(cam.TryAssignIPAddressToDevice(cam.getTunnelDeviceMACID, "127.0.0.3"));
                cam.initializeCameraInterface();
                cam.SetupCameraToMultiCastImageData();
                try
                {
                    // Each measurement writes its focus data, text and picture, into the data folder.
                    string focusData = Path.Combine(t.LocalDataFileDirectoryPath, cam.ComponentName + "_8000_" + cam.FocusTargetPosition + "_FocusData");
                    // Boxes of 8 and 16 in under the Top camera (Z 74 in, 10 degrees); the fine
                    // search steps 0.4 in.
                    foreach (double target in new[] { 67.02, 58.89 })
                    {
                        // Deleting both files first means the File.Exists check proves that this
                        // pass wrote them.
                        File.Delete(focusData + ".txt");
                        File.Delete(focusData + ".png");
                        File.WriteAllText(targets, "127.0.0.3 " + target.ToString(CultureInfo.InvariantCulture) + "\n");
                        CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs r = Measure(cam, false);
                        Assert.Equal(0, r.Status);
                        // The distance may be off by one 0.4 in fine step either way: for 67.02
                        // the accepted range is 66.62 to 67.42.
                        Assert.InRange(r.ObjectDistanceInInches, target - 0.4, target + 0.4);
                        Assert.True(File.Exists(focusData + ".txt") && File.Exists(focusData + ".png"));
                    }
                    // Cancelled right after it starts, the measurement must report Cancelled and
                    // status -100 rather than 0.
                    CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs cancelled = Measure(cam, true);
                    Assert.True(cancelled.Cancelled);
                    Assert.Equal(-100, cancelled.Status);
                }
                finally
                {
                    // These run even when an assertion fails, so multicast stops, the tunnel shuts
                    // down and the target file is removed.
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
                Tunnel t = NewTunnel(form, Pc, Sample("ranger_tunnel"));
                // The ranger, the conveyor and the counts 7 and 1 are put into the tunnel by
                // member name before the wizard is created; 7 and 1 reappear in the input file.
                Ranger ranger = AddRanger(t);
                Set(t, "m_hRanger", ranger);
                Conveyor belt = new Conveyor(t, "Conveyor");
                belt.initialize();
                t.TunnelComponentCollection.Add(belt.ComponentName, belt);
                Set(t, "m_hConveyor", belt);
                Set(t, "m_nNbrOfCamerasInTunnel", 7);
                Set(t, "m_nNbrOfRangersInTunnel", 1);
                for (int n = 1; n <= 7; n++)
                {
                    Camera cam = AddCamera(t, n);
                    // The second-box name is the first-box name with First replaced by Second,
                    // which the line comparison below depends on.
                    cam.m_arrAutoCalibrationDataFilenames[0] = cam.ComponentName + "FirstBox.bmp";
                    cam.m_arrAutoCalibrationDataFilenames[1] = cam.ComponentName + "SecondBox.bmp";
                }
                ranger.m_arrAutoCalibrationDataFilenames[0] = "RangerFirstBoxProfile.log";
                ranger.m_arrAutoCalibrationDataFilenames[1] = "RangerSecondBoxProfile.log";
                try
                {
                    using (AutoCalibrateWizard w = new AutoCalibrateWizard(form, t))
                    {
                        // A result of 0 means the input file was written; its path is then read
                        // from the wizard.
                        Assert.Equal(0, Call(w, "WriteAutoCalibInputParameterFile"));
                        string input = (string)Get(w, "m_strParameterFileNameWithPath");
                        string[] lines = File.ReadAllLines(input);
                        Assert.Equal(new[] { "AutoCalibResults.txt", "270000", "7", "1" }, new[] { lines[1], lines[2], lines[3], lines[4] });
                        int box1 = Array.IndexOf(lines, "8.00, 8.00, 8.00");
                        // The first box size line anchors the block: offset 1 is the ranger's
                        // first profile, 2 to 8 the seven camera images, 9 the 12-inch box size,
                        // 10 the ranger's second profile and 11 to 17 the cameras again.
                        Assert.Equal(new[] { "RangerFirstBoxProfile.log", "12.00, 12.00, 12.00", "RangerSecondBoxProfile.log" }, new[] { lines[box1 + 1], lines[box1 + 9], lines[box1 + 10] });
                        for (int i = 0; i < 7; i++)
                            Assert.Equal(lines[box1 + 2 + i].Replace("First", "Second"), lines[box1 + 11 + i]);

                        ComputeCameraPose pose = new ComputeCameraPose();
                        int nProgress = 0;
                        ComputeCameraPose.ComputePoseCompletedEventArgs end = null;
                        ManualResetEvent done = new ManualResetEvent(false);
                        // Interlocked is used because the count is read by this thread while the
                        // handler may run on another.
                        pose.PoseProgressChange += a => Interlocked.Increment(ref nProgress);
                        pose.ComputePoseCompleted += (s, a) => { end = a; done.Set(); };
                        pose.DoCameraPoseCalculationAsync(input, Guid.NewGuid());
                        Assert.True(done.WaitOne(60000));
                        Assert.Null(end.Error);
                        // The progress count is given up to 5 s more, since a progress event need
                        // not have arrived when completion was signalled.
                        Assert.True(SpinWait.SpinUntil(() => nProgress > 0, 5000));

                        // The summary page reads the results back as each camera's device pose.
                        Call(w, "AutoCalibUserSummaryWizPg_ShowFromNext", null, EventArgs.Empty);
                        // The page handler, called directly with a null sender, must have set this
                        // flag.
                        Assert.True((bool)Get(w, "m_bAutoCalUtilityDataValid"));
                        ListView list = (ListView)Get(w, "userSummaryListView");
                        Assert.Equal(7, list.Items.Count);
                        foreach (ListViewItem item in list.Items)
                        {
                            // Each row's text is a component name; sub-items 1 to 3 must equal
                            // that camera's X, Z and pitch formatted to two decimals, e.g. 12.3 as
                            // "12.30".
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
