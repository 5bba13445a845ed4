/*
 * Captures calibration images from a set of tunnel cameras over TCP. When the RangeFinder is the
 * focus source, it also logs the RangeFinder's focus samples around an encoder trigger.
 * CaptureTunnelDataAsync registers a task ID and runs CaptureTunnelDataEx through delegate
 * BeginInvoke. That method listens on a local port and gives each accepted camera connection an
 * ImageTransferOperation, which streams a BMP to disk on its own delegate thread. It then polls
 * the transfers and the RangeFinder state every 100 ms until all finish, a timeout or error
 * occurs, or the task is cancelled. FocusDataRxEventHandler fills ring buffers and a memory log
 * that are written to a file at the end, while errors collect in a list that decides success and
 * progress and completion are posted to the caller's synchronization context.
 */
using System;
using System.Net.Sockets;
using System.Net;
using System.Collections;
using System.IO;
using ZALDETIA.AV6010.InstallApp;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Threading;
using System.Text;

namespace ZALDETIA.AV6010.TunnelDataCapture
{
    /// <summary>
    /// Capture state lives in instance fields: the error list, the ring buffers, the box type and
    /// the file-name lists. CaptureTunnelDataEx and the Ranger event handler share these fields,
    /// and each capture resets them at its start.
    /// </summary>
    public class TunnelDataCaptureEx
    {
        /// <summary>
        /// Handles supplied once at construction. The directory path is concatenated with file
        /// names as is when old images are deleted and when the RangeFinder log is written, so it
        /// is expected to end with a separator.
        /// </summary>
        public struct TunnelDataCaptureInputParams
        {
            public Tunnel m_hTunnel;
            public Ranger m_hRanger;
            public string m_strImageDirectoryPath;
        }

        /// <summary>
        /// Stages driven by FocusDataRxEventHandler. PreTrigger keeps a rolling window, Trigger
        /// logs each sample while the encoder-trigger bit is set, PostTrigger keeps a fixed count
        /// of later samples, and Finished stops recording. Captures without the RangeFinder start
        /// at Finished.
        /// </summary>
        public enum eRangerDataCaptureState
        {
            PreTrigger,
            Trigger,
            PostTrigger,
            Finished,
        }

        /// <summary>
        /// Codes that SetError records into the capture's error list. Any recorded code, NoError
        /// included, makes TunnelDataCaptureSuccess false.
        /// </summary>
        public enum eErrorCode
        {
            NoError = 0,
            InvalidParam1,
            InvalidParam2,
            ConnectionTimeout,
            RangerFailed,
            CameraSendDataFailed,
            InitConnectionFailed,
            StartConnectionFailed,
            FinishConnectionFailed,
            CaughtException,
            AbortedByUser,
            Timeout,
        }

        /// <summary>
        /// Selects the image and log file name suffixes and the index used in the calibration
        /// file-name arrays (0 for the first and verify boxes, 1 for the second). It also selects
        /// which image name collection gets filled.
        /// </summary>
        public enum eBoxType
        {
            FirstCalibrationBox = 0,
            SecondCalibrationBox = 1,
            VerifyCalibrationBox = 2,
        }

        /// <summary>
        /// One entry of m_DataCollectionErrors. SetError fills all three fields, and GetErrorStatus
        /// hands back the code and the description.
        /// </summary>
        private class DataCaptureError
        {
            public eErrorCode m_errorCode;
            public string m_strErrorDesc;
            public string m_strDeviceName;

            public DataCaptureError()
            {
               
            }
        }
        
        /// <summary>
        /// Ring length for the pre- and post-trigger RangeFinder samples. Because it is a power of
        /// two, the mask below can replace a modulo.
        /// </summary>
        private const int m_nRangerPrePostTriggerDataArraySize = 16;  // Must be a power of 2.
        /// <summary>
        /// ANDing an index with 15 keeps it in 0..15, for example 16 &amp; 15 = 0 and 17 &amp; 15 =
        /// 1, which is how both rings wrap.
        /// </summary>
        private const int m_nRangerPrePostTriggerDataArrayMask = m_nRangerPrePostTriggerDataArraySize - 1;
        /// <summary>
        /// Also the MemoryStream's initial capacity. A log line that would bring the running total
        /// to this size or more is dropped.
        /// </summary>
        private const int m_nMemoryStreamLogSize = 1000000; // Track room where Ranger Data Logging can occur before writing it to a file.

        /// <summary>
        /// Maps each running task ID to its AsyncOperation. TaskCancelled treats an ID missing from
        /// the table as cancelled, and both CancelAsync and normal completion remove it. Adds and
        /// removes are done under SyncRoot.
        /// </summary>
        private HybridDictionary userStateLifetime = new HybridDictionary();
        public delegate void TunnelDataCaptureProgressChangeEventHandler(TunnelDataProgressEventArgs arg);
        /// <summary>
        /// Raised on the caller's synchronization context through OnProgressReportDelegate, about
        /// once per 100 ms polling pass while a capture runs.
        /// </summary>
        public event TunnelDataCaptureProgressChangeEventHandler TunnelDataCaptureProgressChange;
        /// <summary>
        /// Set by InitializeDelegates; asyncOp.Post routes each progress report through it to
        /// ReportProgress.
        /// </summary>
        SendOrPostCallback OnProgressReportDelegate;

        /// <summary>
        /// Progress payload. This class always passes 0 as Status, and the percentage is elapsed
        /// time measured against the current overall timeout, not bytes transferred.
        /// </summary>
        public class TunnelDataProgressEventArgs : ProgressChangedEventArgs
        {
            private int m_nStatus;
            private eRangerDataCaptureState m_eRangerState;
            private int m_nNbrOfCameraConnected;
            private string m_strProgressMessage;

            public TunnelDataProgressEventArgs(int nStatus, string strProgressMessage, eRangerDataCaptureState eRangerState, int nNbrOfCameraConnected, int progressPercentage, object userToken)
                : base(progressPercentage, userToken)
            {
                m_nStatus = nStatus;
                m_eRangerState = eRangerState;
                m_nNbrOfCameraConnected = nNbrOfCameraConnected;
                m_strProgressMessage = strProgressMessage;
            }

            public int Status
            {
                get { return m_nStatus; }
            }

            public eRangerDataCaptureState RangerState
            {
                get { return m_eRangerState; }
            }


            /// <summary>
            /// Number of entries in the capture's transfer table when the event was built, which
            /// includes a camera whose transfer initialization failed.
            /// </summary>
            public int CameraConnectionsMade
            {
                get { return m_nNbrOfCameraConnected; }
            }

            public string ProgressMessage
            {
                get { return m_strProgressMessage; }
            }
        }

        public delegate void TunnelDataCaputeCompletedEventHandler(object sender, TunnelDataCaptureCompleteEventArgs arg);
        /// <summary>
        /// Raised once per capture that had an AsyncOperation, after that operation is completed on
        /// the caller's context.
        /// </summary>
        public event TunnelDataCaputeCompletedEventHandler TunnelDataCaptureCompleted;
        /// <summary>
        /// Routes the completion post to OperationCompleted.
        /// </summary>
        SendOrPostCallback OnCompletedDelegate;

        /// <summary>
        /// Status is 0 on success and -1 on any failure, exception or cancellation. Cancelled tells
        /// whether the task ID had already left the task table when completion was reported.
        /// </summary>
        public class TunnelDataCaptureCompleteEventArgs : AsyncCompletedEventArgs
        {
            private int m_nStatus;

            public int Status
            {
                get { return m_nStatus; }
            }

            public string CompletionMessage
            {
                get { return m_strCompletionMessage; }
            }
            private string m_strCompletionMessage = string.Empty;

            public TunnelDataCaptureCompleteEventArgs(int nStatus, string strCompletionMessage, Exception e, bool canceled, object state) : base(e, canceled, state)
            {
                m_nStatus = nStatus;
                m_strCompletionMessage = strCompletionMessage;
            }

        }

        /// <summary>
        /// The SendOrPost delegates must exist before any capture posts progress, so they are built
        /// here.
        /// </summary>
        public TunnelDataCaptureEx(TunnelDataCaptureInputParams inputParams)
        {
            m_InputParams = inputParams;
            InitializeDelegates();
        }

        // This method is used to notify the TunnelData class where the image files were placed
        public StringCollection FirstBoxImageFileNameCollection
        {
            // Returns the live collection, not a copy; the next capture for the first or verify
            // box clears it.
            get { return m_FileNamesOfFirstBoxImages; }
        }

        public StringCollection SecondBoxImageFileNameCollection
        {
            // Filled only by SecondCalibrationBox captures and also returned live.
            get { return m_FileNamesOfSecondBoxImages; }
        }

        /// <summary>
        /// Starts a capture without blocking the caller. The task ID must be unique among running
        /// tasks or ArgumentException is thrown. CaptureTunnelDataEx then runs on a thread-pool
        /// thread, and its events come back on the context captured here.
        /// </summary>
        public virtual void CaptureTunnelDataAsync(int nNbrOfCameras, eBoxType boxType, object taskID)
        {
            // CreateOperation records the current SynchronizationContext; later Post and
            // PostOperationCompleted calls marshal to it.
            AsyncOperation asyncOp = AsyncOperationManager.CreateOperation(taskID);
            lock (userStateLifetime.SyncRoot)
            {
                if (userStateLifetime.Contains(taskID))
                {
                    throw new ArgumentException(
                        "Task ID parameter must be unique.", "taskID");
                }

                userStateLifetime[taskID] = asyncOp;
            }

            WorkerEventHandler workerDelegate = new WorkerEventHandler(CaptureTunnelDataEx);
            // No callback or EndInvoke is used; results reach the caller only through the
            // completion event and the error accessors.
            workerDelegate.BeginInvoke(nNbrOfCameras, boxType, asyncOp, null, null);
        }

        /// <summary>
        /// Attempts to cancel the specified asynchronous operation.
        /// </summary>
        /// <param name="taskID">The ID of the operation to cancel.</param>
        public void CancelAsync(object taskID)
        {
            // Removing the ID is the whole cancellation. On its next pass the worker loop finds
            // the ID missing, aborts every transfer and records AbortedByUser. Unknown or already
            // finished IDs are ignored.
            AsyncOperation asyncOp = userStateLifetime[taskID] as AsyncOperation;
            if (asyncOp != null)
            {
                lock (userStateLifetime.SyncRoot)
                {
                    userStateLifetime.Remove(taskID);
                }
            }
        }

        /// <summary>
        /// Runs on the caller's context as the target of asyncOp.Post.
        /// </summary>
        private void ReportProgress(object operationState)
        {
            TunnelDataProgressEventArgs e = operationState as TunnelDataProgressEventArgs;
            OnProgressChanged(e);
        }

        protected void OnProgressChanged(TunnelDataProgressEventArgs arg)
        {
            if (TunnelDataCaptureProgressChange != null)
            {
                TunnelDataCaptureProgressChange(arg);
            }
        }


        /// <summary>
        /// This method is called to notify subscribers of the completion of the Data Collection Operation.
        /// </summary>
        private void CompletionMethod(int nStatus, string strCompletionMessage, Exception e, bool canceled, AsyncOperation asyncOp)
        {
            // A cancelled ID was already removed by CancelAsync, so removal happens here only for
            // uncancelled tasks. PostOperationCompleted ends the AsyncOperation, and no more
            // progress can be posted for it afterwards.
            if (!canceled)
            {
                lock (userStateLifetime.SyncRoot)
                {
                    userStateLifetime.Remove(asyncOp.UserSuppliedState);
                }
            }

            TunnelDataCaptureCompleteEventArgs eventArgs = new TunnelDataCaptureCompleteEventArgs(nStatus, strCompletionMessage, e, canceled, asyncOp.UserSuppliedState);
            asyncOp.PostOperationCompleted(OnCompletedDelegate, eventArgs);
        }

        /// <summary>
        /// Target of the completion post, running on the caller's context.
        /// </summary>
        private void OperationCompleted(object operationState)
        {
            TunnelDataCaptureCompleteEventArgs e = operationState as TunnelDataCaptureCompleteEventArgs;
            OnMeasurementCompleted(e);
        }

        protected void OnMeasurementCompleted(TunnelDataCaptureCompleteEventArgs arg)
        {
            if (TunnelDataCaptureCompleted != null)
            {
                TunnelDataCaptureCompleted(this, arg);
            }
        }

        /// <summary>
        /// This method resets the TCP connection on all of the cameras.  This must be done before attempting to transfer
        /// Multi-camera image data.  On each camera a TCP listen socket is opened and the camera client sockets connect to the
        /// listeners.
        /// </summary>
        public virtual void CaptureTunnelDataEx(int nNbrOfCameras, eBoxType boxType, System.ComponentModel.AsyncOperation asyncOp)
        {
            // When asyncOp is null this runs fully synchronously and posts no progress or
            // completion; the caller then reads TunnelDataCaptureSuccess and GetErrorStatus.
            bool bTunnelDataCaptureDone = false;

            // The loop runs only while the error list is empty, so errors left from a previous
            // capture would otherwise end it at once.
            ResetErrors();
            m_eBoxType = boxType;
            // Accepts 1 to 8 cameras. For example, 0 or 9 becomes 1 and a message is shown, so the
            // capture then waits for a single camera.
            if (nNbrOfCameras < 1 || nNbrOfCameras > 8)
            {
                m_InputParams.m_hTunnel.MainForm.addErrorMessage("Number of cameras is out of range using a default.");
                nNbrOfCameras = 1;
            }

            // Clears only the collection for this box type: the first and verify boxes share one
            // list and the second box has its own.
            ImageFileNameCollection.Clear();

            // The handler is subscribed before the buffers are reset, but m_bRecordFocusData stays
            // false until the reset is done, so samples arriving in between are ignored.
            if (m_InputParams.m_hTunnel.IsRangeFinderTheTunnelFocusSource())
            {
                m_bRecordFocusData = false;
                eventFocusDataHandler = new Ranger.FocusDataRcvdEventHandler(FocusDataRxEventHandler);
                m_InputParams.m_hRanger.FocusDataRcvdEvent += eventFocusDataHandler;
            }
            else
            {
                eventFocusDataHandler = null;
            }

            TunnelDataProgressEventArgs eventArg = null;
            Exception eventException = null;

            bool bCanceled = ((asyncOp != null) && TaskCancelled(asyncOp.UserSuppliedState));

            Tunnel hTunnel = m_InputParams.m_hTunnel;
            int nNbrOfCamerasToConnect = nNbrOfCameras;

            TcpListener listener = null;

            string strErrorDescription = string.Empty;

            // Start of the overall timeout window; both limits below are in milliseconds.
            DateTime dtStartTime = DateTime.Now;
            // Overall limit while no camera has connected. Once the first camera connects, it is
            // replaced by the elapsed time plus 60,000.
            double dTimeoutInMilliseconds = 120000;
            // Longest allowed gap between successive camera connections once at least one camera
            // has connected and more are expected.
            double dConnectionTimeout = 8000;

            Hashtable hashtableOfCameraTransferOperations = null;
            string strStatusMessage = string.Empty;
            string strExceptionMessage = string.Empty;


            try
            {
                // Every camera is switched into the capture configuration before the listener
                // opens. The outer finally restores each camera whatever the outcome.
                foreach (String strCurrentDeviceComponentName in hTunnel.TunnelComponentCollection.Keys)
                {
                    TunnelComponent hComp = (TunnelComponent)hTunnel.TunnelComponentCollection[strCurrentDeviceComponentName];
                    if (hComp.ComponentType == TunnelComponentType.Camera)
                    {
                        Camera cam = (Camera)hComp;
                        cam.RestoreTachSourceToSystemConfiguration();
                        cam.SetCameraDigitalZoomMode(false);
                        cam.ChangeConfigOfCameraIDSInterface();
                    }
                }

                // Cameras connect as clients to this address and port, with a backlog equal to the
                // number of cameras expected. Parse throws on a malformed address, and the outer
                // catch reports that.
                IPAddress localInterface = IPAddress.Parse(hTunnel.strLocalIPAddress);
                int nPortNbr = 9950;
                listener = new TcpListener(localInterface, nPortNbr);
                listener.Start(nNbrOfCamerasToConnect);

                if (m_InputParams.m_hTunnel.IsRangeFinderTheTunnelFocusSource())
                {
                    // Prepare to log the Ranger Data to a file.
                    m_LogMemoryStream = new MemoryStream(TunnelDataCaptureEx.m_nMemoryStreamLogSize);
                    m_CurrentMemoryStreamLogSize = 0;
                    // The post index restarts at 0, so Finished comes after exactly 16
                    // post-trigger samples. The pre index keeps its old value, and the write-out
                    // starts from wherever it points.
                    m_nRangerPostTriggerIndex = 0;
                    Array.Clear(m_arrPreTriggerFocusData, 0, m_arrPreTriggerFocusData.Length);
                    Array.Clear(m_arrPostTriggerFocusData, 0, m_arrPostTriggerFocusData.Length);
                    m_eRangerState = eRangerDataCaptureState.PreTrigger;
                    m_bRecordFocusData = true;
                }
                else
                {
                    // Without the RangeFinder, its state starts at Finished, so only the cameras
                    // decide when the capture completes.
                    m_eRangerState = eRangerDataCaptureState.Finished;
                }

                bool bTransferInProgress = false;
                int nProgressPercentage = 0;
                // Reset on every accepted connection so the gap between connections can be
                // measured.
                DateTime dtLastConnectionTime = DateTime.Now;
                // Keyed by camera component name; each key owns one ImageTransferOperation for
                // this capture.
                hashtableOfCameraTransferOperations = new Hashtable();

                #region Loop connecting each camera to Tunnel Service

                // Chosen from the box type when a camera connects, and used after the loop to name
                // and register the RangeFinder log.
                string strImageFileNameOfRangerData = string.Empty;
                int nExistingRangerDataArrayIndex = 0;
                // Each pass accepts at most one pending connection, checks both timeouts, updates
                // progress and checks for cancellation. Any recorded error ends the loop, because
                // the condition requires an empty error list.
                while ((this.TunnelDataCaptureSuccess) && !bTunnelDataCaptureDone)
                {
                    // Pending lets the loop poll for connections without blocking in
                    // AcceptTcpClient.
                    if (listener.Pending())
                    {
                        // Get Camera Connection and initiate a data transfer
                        TcpClient socketToCameraClient = listener.AcceptTcpClient();
                        dtLastConnectionTime = DateTime.Now;

                        // A camera is identified only by the remote IP address of its connection.
                        string strIPAddress = ((System.Net.IPEndPoint)socketToCameraClient.Client.RemoteEndPoint).Address.ToString();
                        string strCameraName = "Camera_" + strIPAddress;
                        TunnelDevice hDevice = null;
                        // If the address matches no tunnel device, hDevice stays null. The name
                        // fallback is then used and the connection is rejected below.
                        if (hTunnel.GetTunnelDeviceFromIPAddress(strIPAddress, ref hDevice))
                        {
                            strCameraName = hDevice.ComponentName;
                        }

                        if (hDevice == null)
                        {
                            // Closed without recording an error, so an unknown host only produces
                            // a warning and does not end the capture.
                            socketToCameraClient.Client.Close();
                            strExceptionMessage = string.Format("{0} is not a tunnel device; its connection was rejected.", strCameraName);
                            m_InputParams.m_hTunnel.MainForm.addWarningMessage(strExceptionMessage);
                        }
                        else if (hashtableOfCameraTransferOperations.Contains(strCameraName))
                        {
                            // Each camera gets one transfer per capture. A second connection from
                            // it is closed with a warning only.
                            socketToCameraClient.Client.Close();
                            strExceptionMessage = string.Format("{0} camera's attempt to transmit another image was rejected.", strCameraName);
                            m_InputParams.m_hTunnel.MainForm.addWarningMessage(strExceptionMessage);
                        }
                        else
                        {
                            // A failed initialization records InitConnectionFailed, which ends the
                            // loop after this pass. The operation is still stored, and its start
                            // call then fails with NotReadyToStart.
                            ImageTransferOperation imageTransferOperation = new ImageTransferOperation();
                            if (!imageTransferOperation.Iniitialize((Camera)hDevice, socketToCameraClient))
                            {
                                string strError = string.Empty;
                                imageTransferOperation.getErrorStatus(out strError);
                                strExceptionMessage = string.Format("{0} camera failed at image transfer initialize: {1}", strCameraName, strError);
                                m_InputParams.m_hTunnel.MainForm.addErrorMessage(strExceptionMessage);

                                SetError(eErrorCode.InitConnectionFailed, strCameraName, null);
                            }

                            hashtableOfCameraTransferOperations.Add(strCameraName, imageTransferOperation);

                            // The file name is the component name plus a box suffix and .bmp. For
                            // example, a camera named Cam1 capturing the second box writes
                            // Cam1SecondBox.bmp and records it at index 1 of its calibration
                            // file-name array.
                            string strImageFileName = hDevice.ComponentName;
                            switch (m_eBoxType)
                            {
                                case eBoxType.FirstCalibrationBox:
                                    strImageFileName += "FirstBox";
                                    nExistingRangerDataArrayIndex = 0;
                                    strImageFileNameOfRangerData = @"RangerFirstBoxProfile.log";
                                    break;
                                case eBoxType.SecondCalibrationBox:
                                    strImageFileName += "SecondBox";
                                    nExistingRangerDataArrayIndex = 1;
                                    strImageFileNameOfRangerData = @"RangerSecondBoxProfile.log";
                                    break;
                                case eBoxType.VerifyCalibrationBox:
                                default:
                                    strImageFileName += "TestBox";
                                    nExistingRangerDataArrayIndex = 0;
                                    strImageFileNameOfRangerData = @"RangerTestBoxProfile.log";
                                    break;
                            }
                            strImageFileName += ".bmp";

                            ((Camera)hDevice).m_arrAutoCalibrationDataFilenames[nExistingRangerDataArrayIndex] = strImageFileName;

                            // Starts the receive thread for this camera. A failure records
                            // StartConnectionFailed, which ends the loop.
                            if (!imageTransferOperation.StartImageDataTransfer(m_InputParams.m_strImageDirectoryPath, strImageFileName))
                            {
                                string strError = string.Empty;
                                imageTransferOperation.getErrorStatus(out strError);
                                strExceptionMessage = string.Format("{0} camera failed at start image transfer: {1}", strCameraName, strError);
                                m_InputParams.m_hTunnel.MainForm.addErrorMessage(strExceptionMessage);

                                SetError(eErrorCode.StartConnectionFailed, strCameraName, null);
                            }

                            // Only the first connection changes the overall limit. If it arrives
                            // 5,000 ms after the start, the limit becomes 65,000 ms, giving every
                            // camera and the RangeFinder 60 s from then.
                            if (hashtableOfCameraTransferOperations.Count == 1)
                            {
                                TimeSpan timeSpanConnection = DateTime.Now - dtStartTime;
                                dTimeoutInMilliseconds = timeSpanConnection.TotalMilliseconds + 60000;
                            }
                        }
                    }

                    // The gap check applies only while some, but not all, of the expected cameras
                    // have connected.
                    if ((hashtableOfCameraTransferOperations.Count >= 1) && (hashtableOfCameraTransferOperations.Count < nNbrOfCameras))
                    {
                        TimeSpan connectionWaitTimeSpan = DateTime.Now - dtLastConnectionTime;
                        // Every tunnel camera not yet in the table gets a ConnectionTimeout error.
                        // Those errors make the loop condition false, so continue leads straight
                        // to the exit.
                        if (connectionWaitTimeSpan.TotalMilliseconds > dConnectionTimeout)
                        {
                            strErrorDescription = "Tunnel Data Collection failed -- timeout waiting for next camera connection.";

                            foreach (string strCurrentDeviceComponentName in hTunnel.TunnelComponentCollection.Keys)
                            {
                                TunnelComponent hComp = (TunnelComponent)hTunnel.TunnelComponentCollection[strCurrentDeviceComponentName];
                                if (hComp.ComponentType == TunnelComponentType.Camera)
                                {
                                    Camera cam = (Camera)hComp;
                                    if (!hashtableOfCameraTransferOperations.ContainsKey(cam.ComponentName))
                                    {
                                       SetError(eErrorCode.ConnectionTimeout, cam.ComponentName, null);
                                    }
                                }
                            }
                            continue;
                        }
                    }

                    // Check RangeFinder State to see if Done.
                    if (m_eRangerState == eRangerDataCaptureState.Finished)
                    {
                        // Once the RangeFinder finishes, recording stops and the handler is
                        // unsubscribed straight away rather than at the end of the capture.
                        m_bRecordFocusData = false;
                        if (eventFocusDataHandler != null)
                        {
                            m_InputParams.m_hRanger.FocusDataRcvdEvent -= eventFocusDataHandler;
                            eventFocusDataHandler = null;
                        }
                    }

                    // Rebuilt on each pass. The in-progress flag is true if any transfer is still
                    // receiving, and the status text lists each camera's percentage.
                    bTransferInProgress = false;
                    if (hashtableOfCameraTransferOperations.Count == 0)
                    {
                        strStatusMessage = "Waiting for cameras to connect and transmit image data.";
                    }
                    else
                    {
                        strStatusMessage = string.Format("{0} cameras connected", hashtableOfCameraTransferOperations.Count);
                        foreach (string key in hashtableOfCameraTransferOperations.Keys)
                        {
                            ImageTransferOperation hImageOperation = (ImageTransferOperation)hashtableOfCameraTransferOperations[key];
                            bTransferInProgress |= hImageOperation.IsImageTransferInProgress;
                            strStatusMessage += string.Format(", {0}({1}%)", hImageOperation.CameraName, hImageOperation.PercentProgress);
                        }
                    }

                    // Completion requires that no transfer is still receiving, that at least the
                    // expected number of cameras connected, and that the RangeFinder has finished.
                    // A transfer whose state became Error or Failed counts as not receiving.
                    if (!bTransferInProgress && (hashtableOfCameraTransferOperations.Count >= nNbrOfCameras) && (m_eRangerState == eRangerDataCaptureState.Finished))
                    {
                        bTunnelDataCaptureDone = true;
                        // Determine if all of the images were created.
                        foreach (string key in hashtableOfCameraTransferOperations.Keys)
                        {
                            ImageTransferOperation hImageOperation = (ImageTransferOperation)hashtableOfCameraTransferOperations[key];
                            // Each transfer gets up to 2,000 ms for its thread to end. A failure
                            // adds an error, but every remaining transfer is still checked.
                            if (!hImageOperation.FinishImageDataTransfer(2000))
                            {
                                string strError = string.Empty;
                                hImageOperation.getErrorStatus(out strError);
                                strExceptionMessage = string.Format("{0} camera failed at finish image transfer: {1}", hImageOperation.CameraName, strError);
                                m_InputParams.m_hTunnel.MainForm.addErrorMessage(strExceptionMessage);

                                SetError(eErrorCode.FinishConnectionFailed, hImageOperation.CameraName, null);
                            }
                            else
                            {
                                string strError = string.Empty;
                                // Reading the status clears the operation's error code, so it is
                                // read only once here.
                                if (hImageOperation.getErrorStatus(out strError) != ImageTransferOperation.eErrorCode.NoError)
                                {
                                    strExceptionMessage = string.Format("{0} camera error during image transfer: {1}", hImageOperation.CameraName, strError);
                                    m_InputParams.m_hTunnel.MainForm.addErrorMessage(strExceptionMessage);

                                    SetError(eErrorCode.FinishConnectionFailed, hImageOperation.CameraName, null);
                                }
                                else
                                {
                                    // This image transfer succeeded.  Save its image filename to tell the caller which files to examine for the
                                    // block of squares at the end of the image.
                                    ImageFileNameCollection.Add(hImageOperation.ImageFilename);
                                }
                            }
                        }
                    }
                    else
                    {
                        // This 100 ms sleep sets the polling rate for connections, timeouts,
                        // progress and cancellation.
                        Thread.Sleep(100);
                        TimeSpan elapsedTime = DateTime.Now - dtStartTime;
                        // Elapsed time over the current limit. For example, 30,000 ms of 120,000
                        // ms gives 25, and the result is clamped to 0..100.
                        nProgressPercentage = (Convert.ToInt32((elapsedTime.TotalMilliseconds * 100) / dTimeoutInMilliseconds));
                        if (nProgressPercentage > 100) nProgressPercentage = 100;
                        if (nProgressPercentage < 0) nProgressPercentage = 0;
                        // On the overall timeout, a general Timeout error is recorded. One more is
                        // added for each late source: the RangeFinder if it has not finished, and
                        // each transfer not in state Finished.
                        if (elapsedTime.TotalMilliseconds > dTimeoutInMilliseconds)
                        {
                            strErrorDescription = "Tunnel Data Collection failed -- timeout waiting for all devices to transmit data.";
                            // Report all of the missing Image Data States
                            SetError(eErrorCode.Timeout, string.Empty, null);
                            if (m_eRangerState != eRangerDataCaptureState.Finished)
                            {
                                SetError(eErrorCode.RangerFailed, m_InputParams.m_hRanger.ComponentName, null);
                            }

                            foreach (string key in hashtableOfCameraTransferOperations.Keys)
                            {
                                ImageTransferOperation hImageOp = (ImageTransferOperation)hashtableOfCameraTransferOperations[key];
                                if (hImageOp.State != ImageTransferOperation.eTransferState.Finished)
                                {
                                    SetError(eErrorCode.CameraSendDataFailed, hImageOp.CameraName, null);
                                }
                            }
                        }
                    }

                    if (asyncOp != null)
                    {
                        // Cancellation is detected by the task ID having left the task table.
                        bCanceled = this.TaskCancelled(asyncOp.UserSuppliedState);
                        if (!bCanceled)
                        {
                            eRangerDataCaptureState rangerState = m_eRangerState;
                            string progressMessage = string.Empty;

                            if (m_InputParams.m_hTunnel.IsRangeFinderTheTunnelFocusSource())
                            {
                                progressMessage += @"RangeFinder State = " + rangerState.ToString() + @".  ";
                            }
                            progressMessage += strStatusMessage;

                            // Status is always 0 here. The message starts with the RangeFinder
                            // state when it is the focus source.
                            eventArg = new TunnelDataProgressEventArgs(0, progressMessage, m_eRangerState, hashtableOfCameraTransferOperations.Count, nProgressPercentage, asyncOp.UserSuppliedState);
                            asyncOp.Post(this.OnProgressReportDelegate, eventArg);
                        }
                        else
                        {
                            // AbortOperation blocks until that transfer's thread returns, so the
                            // transfers are stopped one after another.
                            foreach (string key in hashtableOfCameraTransferOperations.Keys)
                            {
                                ImageTransferOperation hImageOperation = (ImageTransferOperation)hashtableOfCameraTransferOperations[key];
                                hImageOperation.AbortOperation();
                            }

                            strErrorDescription = "Tunnel Data Collection failed -- aborted by user.";
                            SetError(eErrorCode.AbortedByUser, string.Empty, null);
                        }
                    }

                }
                #endregion Loop connecting each camera to Tunnel Service

                // Only a fully successful capture writes the RangeFinder log. The file gets the
                // pre-trigger ring oldest first, then the trigger-phase log, then the post-trigger
                // ring.
                if (this.TunnelDataCaptureSuccess && m_InputParams.m_hTunnel.IsRangeFinderTheTunnelFocusSource())
                {
                    // Index 0 for the first and verify boxes and 1 for the second, matching the
                    // camera file-name arrays.
                    m_InputParams.m_hRanger.m_arrAutoCalibrationDataFilenames[nExistingRangerDataArrayIndex] = strImageFileNameOfRangerData;
                    // The directory and file name are joined with no separator added.
                    string strRangerDataFileName = m_InputParams.m_strImageDirectoryPath + strImageFileNameOfRangerData;

                    FileStream rangerFileStream = null;
                    BinaryWriter rangerBinWriter = null;
                    try
                    {
                        int nTriggerIndex = 0;
                        // FileMode.Create replaces an earlier log of the same name.
                        rangerFileStream = new FileStream(strRangerDataFileName, System.IO.FileMode.Create);
                        rangerBinWriter = new BinaryWriter(rangerFileStream);

                        UTF7Encoding encoding = new UTF7Encoding();

                        // Write the PreTrigger Data to the file from the cache
                        nTriggerIndex = 0;

                        // Starts at the pre index, which is the next slot to be overwritten and
                        // therefore the oldest sample. With index 5 the order is 5..15, then 0..4.
                        // Empty slots are skipped.
                        for (; nTriggerIndex < m_nRangerPrePostTriggerDataArraySize; nTriggerIndex++)
                        {
                            int nActualIndex = m_nRangerPreTriggerIndex + nTriggerIndex;
                            nActualIndex &= TunnelDataCaptureEx.m_nRangerPrePostTriggerDataArrayMask;

                            Ranger.FocusDataEventArgs focusArg = m_arrPreTriggerFocusData[nActualIndex];
                            if (focusArg != null)
                            {
                                string strFocusDataLine = focusArg.uTachometerCount
                                                            + "," + focusArg.nLeftEdgeInMilliInches
                                                            + "," + focusArg.nRightEdgeInMilliInches
                                                            + "," + focusArg.uZHeightInMilliInches
                                                            + "," + focusArg.uCondition
                                                            + "," + focusArg.uBoxNumber
                                                            + "\r\n";
                                // Each line holds comma-separated decimal fields ending in CRLF,
                                // the same format as the trigger-phase log.
                                byte[] arrDataLine = encoding.GetBytes(strFocusDataLine);
                                rangerBinWriter.Write(arrDataLine);
                                // Clearing the slot leaves the ring empty for the next capture.
                                m_arrPreTriggerFocusData[nActualIndex] = null;  // Mark Data Sent
                            }
                        }

                        // Write the EncoderTrigger to File from Cache
                        m_LogMemoryStream.Seek(0, SeekOrigin.Begin);
                        // GetBuffer exposes the whole backing array, so only the first
                        // m_CurrentMemoryStreamLogSize bytes, which are the ones actually logged,
                        // are written.
                        rangerBinWriter.Write(m_LogMemoryStream.GetBuffer(), 0, m_CurrentMemoryStreamLogSize);

                        //Write the PostTrigger Data to the file from the cache
                        nTriggerIndex = 0;
                        // The post index wrapped to 0 when Finished was reached, so this writes
                        // slots 0..15 in the order they arrived.
                        for (; nTriggerIndex < m_nRangerPrePostTriggerDataArraySize; nTriggerIndex++)
                        {
                            int nActualIndex = m_nRangerPostTriggerIndex + nTriggerIndex;
                            nActualIndex &= TunnelDataCaptureEx.m_nRangerPrePostTriggerDataArrayMask;

                            Ranger.FocusDataEventArgs focusArg = m_arrPostTriggerFocusData[nActualIndex];
                            if (focusArg != null)
                            {
                                string strFocusDataLine = focusArg.uTachometerCount
                                                            + "," + focusArg.nLeftEdgeInMilliInches
                                                            + "," + focusArg.nRightEdgeInMilliInches
                                                            + "," + focusArg.uZHeightInMilliInches
                                                            + "," + focusArg.uCondition
                                                            + "," + focusArg.uBoxNumber
                                                            + "\r\n";
                                byte[] arrDataLine = encoding.GetBytes(strFocusDataLine);
                                rangerBinWriter.Write(arrDataLine);
                                m_arrPostTriggerFocusData[nActualIndex] = null;  // Mark Data Sent
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        // A save failure shows a message box on this worker thread and records
                        // CaughtException, which turns the result into a failure.
                        AV6010Install.AV6010_ErrorMessageBox("Caught exception: " + e.ToString() + " while trying to save RangeFinder data.");

                        strErrorDescription = "Tunnel Data Collection failed -- caught exception saving RangeFinder data to a file.";
                        eventException = e;
                        SetError(eErrorCode.CaughtException, m_InputParams.m_hRanger.ComponentName, e);
                    }
                    finally
                    {
                        if (rangerBinWriter != null)
                        {
                            rangerBinWriter.Close();
                            rangerBinWriter = null;
                        }
                        if (rangerFileStream != null)
                        {
                            rangerFileStream.Close();
                            rangerFileStream = null;
                        }
                    }

                    // The memory log is released once it has been written.
                    m_LogMemoryStream.Close();
                    m_LogMemoryStream = null;
                }

                if (asyncOp != null)
                {
                    // Success is reported only if no error was recorded and the last pass saw no
                    // cancellation. The cancelled flag passed on is read again from the task
                    // table.
                    if (this.TunnelDataCaptureSuccess && !bCanceled)
                    {
                        strErrorDescription = "Tunnel Data Collection successfull.";
                        this.CompletionMethod(0, strErrorDescription, eventException, this.TaskCancelled(asyncOp.UserSuppliedState), asyncOp);
                    }
                    else
                    {
                        // Errors such as a failed initialization or start leave no description
                        // here, so a generic one is used.
                        if (string.IsNullOrEmpty(strErrorDescription))
                        {
                            strErrorDescription = "Tunnel Data Collection failed.";
                        }
                        this.CompletionMethod(-1, strErrorDescription, eventException, TaskCancelled(asyncOp.UserSuppliedState), asyncOp);
                    }
                }
            }
            catch (Exception e)
            {
                // Any unexpected exception shows a message box, records CaughtException, and
                // reports -1 when there is an operation to complete.
                AV6010Install.AV6010_ErrorMessageBox("CaptureTunnelDataEx() caught exception." + Environment.NewLine + e.ToString());
                SetError(eErrorCode.CaughtException, string.Empty, e);
                if (asyncOp != null)
                {
                    CompletionMethod(-1,  "Exception occurred during tunnel data collection",e, TaskCancelled(asyncOp.UserSuppliedState), asyncOp); // signal task complete
                }
            }
            finally
            {
                // Runs on every exit path. It stops accepting connections, restores each camera's
                // configuration and unsubscribes the RangeFinder handler if it is still attached.
                m_bRecordFocusData = false;
                if (listener != null)
                {
                    listener.Stop();
                }

                foreach (String strCurrentDeviceComponentName in hTunnel.TunnelComponentCollection.Keys)
                {
                    TunnelComponent hComp = (TunnelComponent)hTunnel.TunnelComponentCollection[strCurrentDeviceComponentName];
                    if (hComp.ComponentType == TunnelComponentType.Camera)
                    {
                        Camera cam = (Camera)hComp;
                        cam.RestoreCameraToSystemConfiguration();
                    }
                }

                if (eventFocusDataHandler != null)
                {
                    m_InputParams.m_hRanger.FocusDataRcvdEvent -= eventFocusDataHandler;
                    eventFocusDataHandler = null;
                }
            }
        }

        /// <summary>
        /// Called from the constructor, so an override in a subclass runs before that subclass's
        /// own constructor body.
        /// </summary>
        protected virtual void InitializeDelegates()
        {
            this.OnProgressReportDelegate = new SendOrPostCallback(ReportProgress);
            this.OnCompletedDelegate = new SendOrPostCallback(this.OperationCompleted);
        }

        /// <summary>
        /// True when the ID is absent, because HybridDictionary returns null for a missing key.
        /// This covers both cancelled and already completed tasks.
        /// </summary>
        private bool TaskCancelled(object taskID)
        {
            return (userStateLifetime[taskID] == null);
        }

        /// <summary>
        /// Appends a described error and returns the new error count; any call, even with NoError,
        /// makes TunnelDataCaptureSuccess false. A null device name is stored as Unknown, but the
        /// message texts use the argument as given.
        /// </summary>
        private int SetError(eErrorCode errorCode, string strDeviceName, Exception ex)
        {
            DataCaptureError newError = new DataCaptureError();

            newError.m_strDeviceName = (strDeviceName == null) ? "Unknown" : strDeviceName;
            newError.m_errorCode = errorCode;
            newError.m_strErrorDesc = string.Empty;

            switch (errorCode)
            {
                case eErrorCode.NoError:
                    {
                        newError.m_strErrorDesc = "No error.";
                        break;
                    }
                case eErrorCode.InvalidParam1:
                    {
                        newError.m_strErrorDesc = "Function parameter #1 is invalid.";
                        break;
                    }
                case eErrorCode.InvalidParam2:
                    {
                        newError.m_strErrorDesc = "Function parameter #2 is invalid.";
                        break;
                    }
                case eErrorCode.ConnectionTimeout:
                    {
                        newError.m_strErrorDesc = strDeviceName + " camera failed to connect.";
                        break;
                    }
                case eErrorCode.RangerFailed:
                    {
                        newError.m_strErrorDesc = "Timed-out waiting for RangeFinder to send its data.";
                        break;
                    }
                case eErrorCode.CameraSendDataFailed:
                    {
                        newError.m_strErrorDesc = "Timed-out waiting for " + strDeviceName + " camera to send all of its data.";
                        break;
                    }
                case eErrorCode.InitConnectionFailed:
                    {
                        newError.m_strErrorDesc = "Initialization of " + strDeviceName + " camera connection failed.";
                        break;
                    }
                case eErrorCode.StartConnectionFailed:
                    {
                        newError.m_strErrorDesc = "Start of image data transfer failed on " + strDeviceName + " camera.";
                        break;
                    }
                case eErrorCode.FinishConnectionFailed:
                    {
                        newError.m_strErrorDesc = "Completion of image data transfer failed on " + strDeviceName + " camera.";
                        break;
                    }
                case eErrorCode.Timeout:
                    {
                        newError.m_strErrorDesc = "Data capture aborted due to time-out.";
                        break;
                    }
                case eErrorCode.AbortedByUser:
                    {
                        newError.m_strErrorDesc = "Tunnel data collection aborted by user.";
                        break;
                    }
                case eErrorCode.CaughtException:
                    {
                        newError.m_strErrorDesc = "Caught exception.";

                        if (ex != null)
                        {
                            newError.m_strErrorDesc += Environment.NewLine;
                            newError.m_strErrorDesc += ex.ToString();
                        }
                        break;
                    }
                default:
                    {
                        newError.m_strErrorDesc = "Error: " + errorCode.ToString() + " description is not defined.";
                        break;
                    }
            }

            m_DataCollectionErrors.Add(newError);

            return m_DataCollectionErrors.Count;
        }

        /// <summary>
        /// Both the capture loop and the final report rely on this. Reading errors with
        /// GetErrorStatus removes them and can turn it back to true.
        /// </summary>
        public bool TunnelDataCaptureSuccess
        {
            get { return (m_DataCollectionErrors.Count == 0); }
        }

        /// <summary>
        /// Pops the most recent error, so repeated calls return errors newest first. Once the list
        /// is empty, a call returns NoError with an empty description.
        /// </summary>
        public eErrorCode GetErrorStatus(out string strErrorDesc)
        {
            eErrorCode errorCode = eErrorCode.NoError;
            strErrorDesc = string.Empty;
            if (m_DataCollectionErrors.Count != 0)
            {
               int nIndex = m_DataCollectionErrors.Count -1;
                DataCaptureError currentError = (DataCaptureError)m_DataCollectionErrors[nIndex];

                m_DataCollectionErrors.RemoveAt(nIndex);

                strErrorDesc = currentError.m_strErrorDesc;
                errorCode = currentError.m_errorCode;
            }

            return errorCode;
        }

        /// <summary>
        /// Called at the start of every capture.
        /// </summary>
        public void ResetErrors()
        {
            m_DataCollectionErrors.Clear();
        }

        #region RangeFinder Event Data Collection
        /// <summary>
        /// Runs whenever the Ranger raises its focus event and advances the state machine that the
        /// capture loop reads on each pass. It does nothing unless m_bRecordFocusData is set.
        /// </summary>
        private void FocusDataRxEventHandler(object sender, Ranger.FocusDataEventArgs arg)
        {
            if (m_bRecordFocusData)
            {
                switch (m_eRangerState)
                {
                    case eRangerDataCaptureState.PreTrigger:
                        {
                            // Keeps the last 16 samples: each one overwrites the oldest slot and
                            // the index wraps. For example, after 18 samples from index 0, the
                            // slots hold samples 3..18 and the index is 2.
                            m_arrPreTriggerFocusData[m_nRangerPreTriggerIndex] = arg;
                            m_nRangerPreTriggerIndex++;
                            m_nRangerPreTriggerIndex &= TunnelDataCaptureEx.m_nRangerPrePostTriggerDataArrayMask;
                            // The sample that carries the encoder-trigger bit is stored in this
                            // ring; the samples after it go to the log.
                            if (0 != (arg.uCondition & (uint)Ranger.eFocusDataCondition.kFocusDataConditionEncoderTrigger))
                            {
                                m_eRangerState = eRangerDataCaptureState.Trigger;
                            }
                            break;
                        }
                    case eRangerDataCaptureState.Trigger:
                        {
                            // Every sample in this state is logged, including the first one
                            // without the trigger bit, which ends the state.
                            if (m_LogMemoryStream != null)
                            {
                                UTF7Encoding encoding = new UTF7Encoding();
                                string strFocusDataLine = arg.uTachometerCount
                                                                + "," + arg.nLeftEdgeInMilliInches
                                                                + "," + arg.nRightEdgeInMilliInches
                                                                + "," + arg.uZHeightInMilliInches
                                                                + "," + arg.uCondition
                                                                + "," + arg.uBoxNumber
                                                                + "\r\n";
                                byte[] arrDataLine = encoding.GetBytes(strFocusDataLine);
                                m_CurrentMemoryStreamLogSize += arrDataLine.Length;   // Fill the memory log until it is full
                                // For example, with 999,990 bytes logged, a 15-byte line would
                                // reach 1,000,005, so it is dropped and the count is restored. A
                                // shorter line that comes later can still fit.
                                if (m_CurrentMemoryStreamLogSize < TunnelDataCaptureEx.m_nMemoryStreamLogSize)
                                {
                                    m_LogMemoryStream.Write(arrDataLine, 0, arrDataLine.Length);
                                }
                                else
                                {
                                    m_CurrentMemoryStreamLogSize -= arrDataLine.Length; // Backup to last write sucess in log
                                }
                            }

                            if (0 == (arg.uCondition & (uint)Ranger.eFocusDataCondition.kFocusDataConditionEncoderTrigger))
                            {
                                m_eRangerState = eRangerDataCaptureState.PostTrigger;
                            }
                            break;
                        }
                    case eRangerDataCaptureState.PostTrigger:
                        {
                            // Exactly 16 samples are stored here before the index wraps back to 0.
                            m_arrPostTriggerFocusData[m_nRangerPostTriggerIndex] = arg;
                            m_nRangerPostTriggerIndex++;
                            m_nRangerPostTriggerIndex &= TunnelDataCaptureEx.m_nRangerPrePostTriggerDataArrayMask;
                            // The post index is reset when each capture starts. Finished is only
                            // reached when the index wraps back to 0.
                            if (m_nRangerPostTriggerIndex == 0)  // Wrapped
                            {
                                m_eRangerState = eRangerDataCaptureState.Finished;
                            }
                            break;
                        }
                    default:
                    case eRangerDataCaptureState.Finished:
                        {
                            break;
                        }
                }
            }
        }

        private System.Collections.Specialized.StringCollection ImageFileNameCollection
        {
            get
            {
                // m_eBoxType is set at the start of each capture, so this picks the list for the
                // current box: first and verify share one list and the second box uses the other.
                if (eBoxType.FirstCalibrationBox == m_eBoxType || eBoxType.VerifyCalibrationBox == m_eBoxType)
                    return m_FileNamesOfFirstBoxImages;
                else
                    return m_FileNamesOfSecondBoxImages;
            }
        }

        /// <summary>
        /// Receives one camera's image over its accepted TCP connection into a file on a delegate
        /// thread. Callers run Iniitialize, then StartImageDataTransfer, then
        /// FinishImageDataTransfer or AbortOperation. The state moves from Created to Ready to
        /// InProgress and ends as Finished, Error, Failed or Aborted.
        /// </summary>
        private class ImageTransferOperation
        {
            private delegate void CameraImageDataTransferDelegate();

            // Constructor

            public ImageTransferOperation()
            {
                IniitializeState();
            }

            public bool Iniitialize(Camera hCamera, TcpClient cameraTCPClient)
            {
                // Resets all progress and error state first, then returns false when either
                // argument is null.
                IniitializeState();
                if (hCamera == null)
                {
                    SetError(eErrorCode.InvalidParam1);
                }
                if (cameraTCPClient == null)
                {
                    SetError(eErrorCode.InvalidParam2);
                }
                else
                {
                    m_hCamera = hCamera;
                    m_cameraTCPClient = cameraTCPClient;
                    m_eTransferState = eTransferState.Ready;
                }

                return (this.m_eErrorCode == eErrorCode.NoError);
            }

            public bool StartImageDataTransfer(string strImageDirPath, string strImageFilename)
            {
                // Fails with NotReadyToStart unless Iniitialize succeeded. An existing file of the
                // same name is deleted first; a failed delete records an error, but the transfer
                // still starts.
                if (m_eTransferState != eTransferState.Ready)
                {
                    SetError(eErrorCode.NotReadyToStart);
                }
                else if (string.IsNullOrEmpty(strImageDirPath))
                {
                    SetError(eErrorCode.InvalidParam1);
                }
                else if (string.IsNullOrEmpty(strImageFilename))
                {
                    SetError(eErrorCode.InvalidParam2);
                }
                else
                {
                    m_strImageDirPath = strImageDirPath;
                    m_strImageFilename = strImageFilename;

                    // Delete the file if it already exists.
                    try
                    {
                        System.IO.File.Delete(m_strImageDirPath + m_strImageFilename);
                    }
                    catch (Exception e)
                    {
                        AV6010Install.AV6010_ErrorMessageBox("Caught exception attempting to delete file '" + m_strImageDirPath + m_strImageFilename + "'." +
                                                             Environment.NewLine + e.ToString());
                        SetError(eErrorCode.InvalidParam2);
                    }

                    m_eTransferState = eTransferState.InProgress;
                    // The receive loop runs through BeginInvoke. The IAsyncResult is kept so that
                    // FinishImageDataTransfer can wait for it and call EndInvoke.
                    dataTransferDelegate = new CameraImageDataTransferDelegate(CameraImageDataTransferThread);
                    dataTransferThreadAsyncResult = dataTransferDelegate.BeginInvoke(null, null);
                }

                return (this.m_eErrorCode == eErrorCode.NoError);
            }

            public bool FinishImageDataTransfer(int timeoutInMSec)
            {
                // With -1 or a pending abort, this blocks until the thread returns. Otherwise it
                // polls every 100 ms, and past the timeout it sets the abort flag, waits for the
                // thread and records Timeout. It returns true only when no error code is set.
                if ((dataTransferThreadAsyncResult == null) || (dataTransferDelegate == null))
                {
                    this.SetError(eErrorCode.TransferNotStarted);
                }
                else if ((timeoutInMSec == -1) || m_bAbortOperation)
                {
                    this.dataTransferDelegate.EndInvoke(dataTransferThreadAsyncResult);
                }
                else
                {
                    DateTime dtStartTime = DateTime.Now;
                    bool bCompleted = false;

                    do
                    {
                        TimeSpan timeSpanTransfer = DateTime.Now - dtStartTime;
                        bCompleted = this.dataTransferThreadAsyncResult.IsCompleted;
                        if (bCompleted)
                        {
                            this.dataTransferDelegate.EndInvoke(dataTransferThreadAsyncResult); // Clean up asynch state
                        }
                        else if (timeSpanTransfer.TotalMilliseconds > timeoutInMSec)
                        {
                            m_bAbortOperation = true;
                            // The receive loop checks the abort flag between reads, and a blocked
                            // read throws after the 500 ms receive timeout, so this wait ends once
                            // the thread sees the flag or its read fails.
                            this.dataTransferDelegate.EndInvoke(dataTransferThreadAsyncResult); // Clean up asynch state
                            m_eTransferState = eTransferState.Failed;
                            SetError(eErrorCode.Timeout);
                            break;  // Exit loop - transfer timed-out
                        }
                        else
                        {
                            Thread.Sleep(100);
                        }

                    } while (!bCompleted && !m_bAbortOperation);
                }
                // An aborted transfer never reaches Finished, even when no error was recorded.
                if ((this.m_eErrorCode == eErrorCode.NoError) && !m_bAbortOperation)
                {
                    m_eTransferState = eTransferState.Finished;
                }

                return (this.m_eErrorCode == eErrorCode.NoError);
            }

            // Get Status
            public bool IsImageTransferInProgress
            {
                // The capture loop treats every other state as not receiving.
                get { return (m_eTransferState == eTransferState.InProgress); }
            }

            // Attempt to abort the operation
            public void AbortOperation()
            {
                // Setting the flag first makes the receive loop stop at its next check; the call
                // then blocks until the thread returns.
                m_bAbortOperation = true;
                this.FinishImageDataTransfer(-1);
                m_eTransferState = eTransferState.Aborted;
            }

            #region Accessor Methods
            public string CameraName
            {
                get
                {
                    if (m_hCamera == null)
                    {
                        return string.Empty;
                    }
                    else
                    {
                        return m_hCamera.ComponentName;
                    }
                }
            }

            public string ImageFilename
            {
                get { return m_strImageFilename; }
            }

            public string ImageDirectoryPath
            {
                get { return m_strImageDirPath; }
            }

            /// <summary>
            /// Bytes received as a percentage of the size taken from the BMP header. For example,
            /// 960,027 of 1,920,054 gives 50. It is 0 until the header is parsed and is capped at
            /// 100.
            /// </summary>
            public uint PercentProgress
            {
                get
                {
                    if (m_uExpectedSizeOfImageInBytes == 0)
                    {
                        m_uTransferProgressPercentage = 0;
                    }
                    else
                    {
                        m_uTransferProgressPercentage = (m_uTotalNbrOfImageBytesRcvd * 100) / m_uExpectedSizeOfImageInBytes;
                    }
                    return (m_uTransferProgressPercentage > 100 ? 100 : m_uTransferProgressPercentage);

                }
            }

            public eTransferState State
            {
                get { return m_eTransferState; }
            }
            #endregion

            private void SetError(eErrorCode errorCode)
            {
                // Keeps only the first error code, but always moves the state to Error.
                if (eErrorCode.NoError == this.m_eErrorCode)  // save first error encountered
                {
                    m_eErrorCode = errorCode;
                }
                m_eTransferState = eTransferState.Error;
            }

            public eErrorCode getErrorStatus(out string strErrorDesc)
            {
                // Reading is destructive: the code is cleared to NoError, and if there was an
                // error the state becomes Failed, so a second call reports no error.
                eErrorCode result = m_eErrorCode;
                strErrorDesc = string.Empty;

                switch (result)
                {
                    case eErrorCode.NoError:		{ strErrorDesc = "No Error";    break;  }
                    case eErrorCode.InvalidParam1:  { strErrorDesc = "Parameter #1 is invalid"; break; }
                    case eErrorCode.InvalidParam2:  { strErrorDesc = "Parameter #2 is invalid"; break; }
                    case eErrorCode.NotReadyToStart:{ strErrorDesc = "Not ready to start image data transfer."; break; }
                    // m_Exception starts as a plain Exception, so ToString always has an object
                    // even before a real exception is stored.
                    case eErrorCode.CaughtException:{ strErrorDesc = "Caught Exception: " + this.m_Exception.ToString(); break; }
                    case eErrorCode.TransferNotStarted: { strErrorDesc = "Image transfer did not start."; break; }
                    case eErrorCode.TransferIncomplete: { strErrorDesc = "Received less than expected amount of Image data."; break; }
                    case eErrorCode.Timeout: { strErrorDesc = "Image transfer timed-out."; break; }
                    default: { strErrorDesc = "Error: " + result.ToString() + " description is not defined."; break; }
                }
                m_eErrorCode = eErrorCode.NoError;
                if (result != eErrorCode.NoError)
                {
                    m_eTransferState = eTransferState.Failed;
                }

                return result;
            }
            #region Operations
            /// <summary>
            /// Runs on the delegate thread. It writes every received block to the file until the
            /// camera closes the connection (Read returns 0) or an abort is requested.
            /// </summary>
            private void CameraImageDataTransferThread()
            {
                // Initialize variables used in the loop
                bool bAllOfTheImageWasReceived = false;
                int nNbrOfDataTransfers = 0;
                int ReceivedDataSize = 0;
                m_uTotalNbrOfImageBytesRcvd = 0;

                // Set TransferProperties
                m_cameraTCPClient.ReceiveBufferSize = RcvBufferBlockSizeInBytes;
                // A Read that waits longer than this throws, and the catch records that as
                // CaughtException.
                m_cameraTCPClient.ReceiveTimeout = RcvDataTimeoutInMSec;

                // Initialize variables used by the finally block
                NetworkStream NetworkInStream = null;
                FileStream imageFileStream = null;
                BinaryWriter imageBinaryWriter = null;
                byte[] arrRcvBufferBytes = null;
                try
                {
                    arrRcvBufferBytes = new byte[RcvBufferBlockSizeInBytes];
                    m_eTransferState = eTransferState.InProgress;
                    NetworkInStream = m_cameraTCPClient.GetStream();
                    // Here a backslash is inserted between the directory and the file name.
                    imageFileStream = new FileStream(m_strImageDirPath + @"\" + m_strImageFilename, FileMode.Create, FileAccess.ReadWrite);
                    imageBinaryWriter = new BinaryWriter(imageFileStream);

                    while ((!m_bAbortOperation) &&
                            (!bAllOfTheImageWasReceived))
                    {
                        ReceivedDataSize = NetworkInStream.Read(arrRcvBufferBytes, 0, RcvBufferBlockSizeInBytes);
                        if (ReceivedDataSize > 0)
                        {
                            imageBinaryWriter.Write(arrRcvBufferBytes, 0, ReceivedDataSize);
                            m_uTotalNbrOfImageBytesRcvd += (uint)ReceivedDataSize;
                            ++nNbrOfDataTransfers;

                            if (1 == nNbrOfDataTransfers)
                            {
                                // The first received block carries the expected image size as the
                                // BMP header's 32-bit little-endian file size in bytes 2..5, so byte
                                // 5 ends up most significant. Example: bytes 2..5 of 36 4C 1D 00
                                // give 0x001D4C36 = 1,920,054 bytes. This assumes the first Read
                                // returned at least 6 bytes.
                                for (int i = 5; i > 1; i--)
                                {
                                    m_uExpectedSizeOfImageInBytes <<= 8;
                                    m_uExpectedSizeOfImageInBytes += arrRcvBufferBytes[i];
                                }
                            }
                        }
                        else
                        {
                            bAllOfTheImageWasReceived = true;
                        }
                    }
                }
                catch (Exception e)
                {
                    m_Exception = e;
                    this.SetError(eErrorCode.CaughtException);
                }
                finally
                {
                    if (NetworkInStream != null)
                    {
                        NetworkInStream.Close();
                        NetworkInStream = null;
                    }
                    if (m_cameraTCPClient != null)
                    {
                        m_cameraTCPClient.Close();
                        m_cameraTCPClient = null;
                    }
                    if (imageBinaryWriter != null)
                    {
                        imageBinaryWriter.Close();
                        imageBinaryWriter = null;
                    }
                    if (imageFileStream != null)
                    {
                        imageFileStream.Close();
                        imageFileStream = null;
                    }

                    // Check if the file is complete
                    if (m_uExpectedSizeOfImageInBytes == 0 || m_uTotalNbrOfImageBytesRcvd < m_uExpectedSizeOfImageInBytes)
                    {
                        // A missing header size, or fewer bytes than the header declares, marks
                        // the transfer incomplete; extra bytes are accepted.
                        SetError(eErrorCode.TransferIncomplete);
                    }

                    // Finished is set only with no error and no abort; otherwise the state left by
                    // SetError or by the caller stays.
                    if ((m_eErrorCode == eErrorCode.NoError) && !m_bAbortOperation)
                    {
                        m_eTransferState = eTransferState.Finished;
                    }
                }
            }
            #endregion

            /// <summary>
            /// Size of each socket read; it is also used as the TCP receive buffer size.
            /// </summary>
            private const int RcvBufferBlockSizeInBytes = 2048;
            private const int RcvDataTimeoutInMSec = 500;

            /// <summary>
            /// Per-transfer codes, separate from the outer eErrorCode. The capture loop turns
            /// failures into InitConnectionFailed, StartConnectionFailed or FinishConnectionFailed.
            /// </summary>
            public enum eErrorCode
            {
                NoError = 0,
                InvalidParam1,
                InvalidParam2,
                NotReadyToStart,
                CaughtException,
                TransferNotStarted,
                TransferIncomplete,
                Timeout,
            }

            public enum eTransferState
            {
                Created = 0,
                Ready,
                InProgress,
                Error,
                Finished,
                Aborted,
                Failed
            }

            // internals
            private void IniitializeState()
            {
                // Used by both the constructor and Iniitialize, so a reused operation starts with
                // no error and no progress.
                m_bAbortOperation = false;
                m_uTransferProgressPercentage = 0;
                m_uExpectedSizeOfImageInBytes = 0;
                m_uTotalNbrOfImageBytesRcvd = 0;
                m_eErrorCode = eErrorCode.NoError;
                m_eTransferState = eTransferState.Created;
            }

            /// <summary>
            /// Set from the caller's thread and read by the receive thread between reads.
            /// </summary>
            private bool m_bAbortOperation;
            private uint m_uTransferProgressPercentage;
            /// <summary>
            /// Filled from the first block's header; 0 means the size is not yet known.
            /// </summary>
            private uint m_uExpectedSizeOfImageInBytes;
            private uint m_uTotalNbrOfImageBytesRcvd;
            private eTransferState m_eTransferState;
            private eErrorCode m_eErrorCode;
            private System.Exception m_Exception = new System.Exception();
            private TcpClient m_cameraTCPClient;
            private string m_strImageDirPath = string.Empty;
            private string m_strImageFilename = string.Empty;
            private CameraImageDataTransferDelegate dataTransferDelegate;
            private IAsyncResult dataTransferThreadAsyncResult;
            private Camera m_hCamera;
        }

        #endregion

        #region Members
        /// <summary>
        /// Signature used to run CaptureTunnelDataEx through BeginInvoke.
        /// </summary>
        private delegate void WorkerEventHandler(int nNbrOfCameras, eBoxType boxType, AsyncOperation asyncOp);
        /// <summary>
        /// Errors of the current capture. An empty list means success, and any entry stops the
        /// capture loop.
        /// </summary>
        private ArrayList m_DataCollectionErrors = new ArrayList(10);

        private eRangerDataCaptureState m_eRangerState;
        /// <summary>
        /// Next slot to write in the pre-trigger ring, which is also the oldest entry once the ring
        /// is full.
        /// </summary>
        private int m_nRangerPreTriggerIndex;
        private int m_nRangerPostTriggerIndex;
        /// <summary>
        /// Rings of RangeFinder samples. They are cleared at each capture start and nulled slot by
        /// slot as they are written to the log file.
        /// </summary>
        private Ranger.FocusDataEventArgs[] m_arrPreTriggerFocusData = new Ranger.FocusDataEventArgs[TunnelDataCaptureEx.m_nRangerPrePostTriggerDataArraySize];
        private Ranger.FocusDataEventArgs[] m_arrPostTriggerFocusData = new Ranger.FocusDataEventArgs[TunnelDataCaptureEx.m_nRangerPrePostTriggerDataArraySize];

        private System.Collections.Specialized.StringCollection m_FileNamesOfFirstBoxImages = new System.Collections.Specialized.StringCollection();
        private System.Collections.Specialized.StringCollection m_FileNamesOfSecondBoxImages = new System.Collections.Specialized.StringCollection();

        private TunnelDataCaptureInputParams m_InputParams;

        /// <summary>
        /// Gate for FocusDataRxEventHandler. It is true only from buffer setup until the
        /// RangeFinder finishes or the capture ends.
        /// </summary>
        private bool m_bRecordFocusData;
        private MemoryStream m_LogMemoryStream;
        /// <summary>
        /// Bytes written to m_LogMemoryStream, kept separately so that a rejected line's length can
        /// be subtracted back.
        /// </summary>
        private int m_CurrentMemoryStreamLogSize;
        /// <summary>
        /// Until a capture sets it, ImageFileNameCollection returns the first-box list.
        /// </summary>
        private eBoxType m_eBoxType = eBoxType.VerifyCalibrationBox;
        /// <summary>
        /// Held so the same delegate instance can later be removed from the Ranger event.
        /// </summary>
        private Ranger.FocusDataRcvdEventHandler eventFocusDataHandler;
        #endregion Members

    }

}
