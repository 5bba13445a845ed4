/// <summary>
/// Class used by an application to receive a package dimensioning results data message.
/// The application listens for pkg dimensioning results data message(s) from an AV6010 Tunnel.
/// </summary>

using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.Threading;
using System.Net;
using System.Net.Sockets;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;

using ZALDETIA.AV6010.InstallApp;

namespace ZALDETIA.AV6010.PkgDimResultsListener
{
    /// <summary>
    /// PkgDimensionResultsListener class 
    /// Listens for package dimensioning results data message from an AV6010 Tunnel.
    /// </summary>
    public class PkgDimensionResultsListener
    {
        /// <summary>
        /// All tunnel dimension messages are received on this UDP port, joined to the tunnel's
        /// multicast group.
        /// </summary>
        private const int m_nBarcodeResultsMessagePort = 10001;

        /// <summary>
        /// Class delegate invoked when an progress event is available.  Function signature is as follows:<br>
        /// void PkgDimResultsMsgProgressChangeEventHandler(PkgDimResultsMsgProgressEventArgs arg);
        /// </summary>
        public delegate void PkgDimResultsMsgProgressChangeEventHandler(PkgDimResultsMsgProgressEventArgs arg);

        /// <summary>
        /// PkgDimResultsMsgProgressChangeEventHandler class type variable used to store a function pointer
        /// to call when an progress event is available.  
        /// </summary>
        private PkgDimResultsMsgProgressChangeEventHandler m_ProgressChangeHandler;

        /// <summary>
        /// SendOrPostCallback class variable used to keep track of the progress event delegate function
        /// that can be used by an application to provide fedback to the user. 
        /// </summary>
        private SendOrPostCallback OnProgressReportDelegate;

        /// <summary>
        /// Class delegate invoked when a listener process is completed.  Function signature is as follows:<br>
        /// public delegate void RcvPkgDimResultsMsgCompletedEventHandler(object sender, RcvPkgDimResultsMsgCompleteEventArgs arg);
        /// </summary>
        public delegate void RcvPkgDimResultsMsgCompletedEventHandler(object sender, RcvPkgDimResultsMsgCompleteEventArgs arg);

        //define the event that is raised on completion of the task 		
        /// <summary>
        /// RcvPkgDimResultsMsgCompletedEventHandler class type variable used to store a function pointer
        /// to call when a process is completed.  Event is stored by the parent caller and when the package
        /// dimension message task terminates, the stored function will be called.  This allows the parent function
        /// to be informed on how the task terminates
        /// </summary>
        private RcvPkgDimResultsMsgCompletedEventHandler m_CompletedHandler;

        /// <summary>
        /// SendOrPostCallback class variable used to keep track of the task completion event delegate function
        /// that can be used by an application to provide fedback to the user. 
        /// </summary>
        private SendOrPostCallback OnCompletedDelegate;

        /// <summary>
        /// Enumeration of return codes which may be returned by Package Dimension Listener Class functions
        /// , m_nStatus field of RcvPkgDimResultsMsgCompleteEventArgs class or returned by the 
        /// GetErrorStatus function
        /// </summary>
        public enum eErrorCode
        {
            /// <summary>
            /// No error
            /// </summary>
            NoError = 0,

            /// <summary>
            /// Input parameter #1 is invalid
            /// </summary>
            InvalidParam1 = 1,

            /// <summary>
            /// Input parameter #2 is invalid
            /// </summary>
            InvalidParam2 = 2,

            //*********errors pertaining to receiving a message via a UDP socket
            /// <summary>
            /// Caught exception
            /// </summary>
            SocketException = 3,

            /// <summary>
            /// Caught exception
            /// </summary>
            GenericException = 4,

            /// <summary>
            /// Aborted by user
            /// </summary>
            AbortedByUser = 5,

            /// <summary>
            /// Timeout
            /// </summary>
            Timeout = 6,

            /// <summary>
            /// Dimension results string parameter count is invalid - 3 values are expected.
            /// </summary>
            DimResultStringParamCount = 7,

            /// <summary>
            /// Dimension resuls message data invalid - cannot convert byte array to a string   
            /// </summary>
            InvalidMsgData = 8,
            /// <summary>
            /// Dimension results message data invalid - cannot convert string representation of a double
            /// parameter to a number.
            /// </summary>
            ParamConversionError = 9
        }

        /// <summary>
        /// Structure containing information entered by a user used to invoke/calibrate the Package
        /// Dimension Listener Algorithm using AV6010 hard ware.
        /// </summary>
        public struct RcvPkgDimMsgInputParams
        {
            /// <summary>
            /// AV6010 Tunnel IP addresses 
            /// </summary>
            public Tunnel m_hTunnel;

            /// <summary>
            /// Maximum time to wait before aborting the package dimensioning data message receipt process (msec). 
            /// </summary>
            public double m_nReceiveMsgTimeoutInMSec;
        }

        /// <summary>
        /// Structure containing data returned by Listener Algorithm function(s).
        /// </summary>
        public struct RcvPkgDimMsgResults
        {
            /// <summary>
            /// Measured parcel width (user units).
            /// </summary>
            public double m_dPkgWidthInUserUnits;

            /// <summary>
            /// Measured parcel length (user units).
            /// </summary>
            public double m_dPkgLengthInUserUnits;

            /// <summary>
            /// Measured parcel height (user units).
            /// </summary>
            public double m_dPkgHeightInUserUnits;
        }

        /// <summary>
        /// Class containing progress event data (% complete plus string message indicating what is currently
        /// being performed).
        /// </summary>
        public class PkgDimResultsMsgProgressEventArgs : ProgressChangedEventArgs
        {
            /// <summary>
            /// Dimensioning message receive task termination status 
            /// </summary>
            int m_nStatus;

            /// <summary>
            /// Progress message 
            /// </summary>
            string m_strProgressMessage;

            /// <summary>
            /// PkgDimResultsMsgProgressEventArgs class constructor.  Initializes private class daa to
            /// dimensioning message receive task termination status, progress message and parameters
            /// that are stored and used by the base ProgressChangedEventArgs class.
            /// </summary>
            /// <param name="nStatus">Dimensioning message receive task termination status</param>
            /// <param name="strProgressMessage">Message containing information as to what the algorithm is currently doing</param>
            /// <param name="progressPercentage">Progress is X% complete.</param>
            /// <param name="userToken">Object reference containing state code.</param>
            public PkgDimResultsMsgProgressEventArgs(int nStatus, string strProgressMessage, int progressPercentage, object userToken)
                : base(progressPercentage, userToken)
            {
                m_nStatus = nStatus;
                m_strProgressMessage = strProgressMessage;
            }

            /// <summary>
            /// Data field assessor function      
            /// </summary>
            public int Status { get { return m_nStatus; } }

            /// <summary>
            /// Data field assessor function
            /// </summary>
            public string ProgressMessage { get { return m_strProgressMessage; } }
        }

        /// <summary>
        /// Class containing package dimensioning results message listener process completion data.
        /// (Task completion status plus string message indicating what is completed if any).
        /// </summary>
        public class RcvPkgDimResultsMsgCompleteEventArgs : AsyncCompletedEventArgs
        {

            /// <summary>
            /// Dimensioning message receive task termination status 
            /// </summary>
            int m_nStatus;

            /// <summary>
            /// Completion message   
            /// </summary>
            private string m_strCompletionMessage = string.Empty;

            /// <summary>
            /// RcvPkgDimResultsMsgCompleteEventArgs class constructor.  Initializes private class daa to
            /// dimensioning message receive task termination status, completion message and parameters that 
            /// are stored and used by the base AsyncCompletedEventArgs class.
            /// </summary>
            /// <param name="nStatus">Dimensioning message receive task termination status</param>
            /// <param name="strCompletionMessage">Message containing information as to what the algorithm is completed .</param>
            /// <param name="e">Results of asynchronous operation.</param>
            /// <param name="canceled">Cancel flag</param>
            /// <param name="state">Object state</param>      
            public RcvPkgDimResultsMsgCompleteEventArgs(int nStatus, string strCompletionMessage,
                Exception e, bool canceled, object state)
                : base(e, canceled, state)
            {
                m_nStatus = nStatus;
                m_strCompletionMessage = strCompletionMessage;

            }

            /// <summary>
            /// Data field assessor function      
            /// </summary>
            public int Status { get { return m_nStatus; } }

            /// <summary>
            /// Data field assessor function
            /// </summary>
            public string CompletionMessage { get { return m_strCompletionMessage; } }
        }

        /// <summary>
        /// Delegate function used to receive package dimensioning results message aysnc callback.
        /// </summary>
        /// <param name="asyncOp">Aysnc operation pointer</param>
        private delegate void WorkerEventHandler(AsyncOperation asyncOp);

        /// <summary>
        /// Table of pending package dimensioning results message receive tasks, keyed by task ID.
        /// If a task ID is no longer stored in the table, the task is considered cancelled.
        /// </summary>
        private HybridDictionary userStateLifetime = new HybridDictionary();

        /// <summary>
        /// Collection of error messages which occured - used to keep the parent application informed of algorithm
        /// exceptions/errors.
        /// </summary>
        private ArrayList m_DataCollectionErrors = new ArrayList(10);

        /// <summary>
        /// Input parameter structure initialization.
        /// </summary>
        private RcvPkgDimMsgInputParams m_InputParams;

        /// <summary>
        /// PkgDimensionResults variable - where package dimension results message results are placed.
        /// </summary>
        public RcvPkgDimMsgResults m_PkgDimensionResults;

        /// <summary>
        /// Constructor - initializes class private varaibles to their default values.
        /// Invoke function to initialize task delgates.
        /// </summary>
        public PkgDimensionResultsListener(RcvPkgDimMsgInputParams inputParams)
        {
            // The input parameters are copied when the listener is built. The Tunnel reference
            // inside them is shared with the caller.
            m_InputParams = inputParams;

            // The callbacks must exist before any async start, because the worker posts to them.
            InitializeDelegates();

            ResetErrors();

            m_PkgDimensionResults.m_dPkgLengthInUserUnits = 0.0;
            m_PkgDimensionResults.m_dPkgWidthInUserUnits = 0.0;
            m_PkgDimensionResults.m_dPkgHeightInUserUnits = 0.0;
        }


        /// <summary>
        /// Calls ReceivePkgDimResultsMsg function asynchronously which listens for a package dimensioning
        /// results message from an AV6010 Tunnel
        /// </summary>
        /// <param name="taskID">Task ID uniquely identifying called task.</param>
        /// 
        public virtual void ReceivePkgDimResultsMsgAsync(object taskID)
        {
            // Create an AsyncOperation for taskID.
            AsyncOperation asyncop = AsyncOperationManager.CreateOperation(taskID);

            // Multiple threads will access the task dictionary, so it must be locked to serialize access.
            lock (userStateLifetime.SyncRoot)
            {

                // A task ID still pending rejects a second start with ArgumentException. An ID can
                // be used again once its task has completed or been cancelled.
                if (userStateLifetime.Contains(taskID))
                {
                    throw new ArgumentException("Task ID parameter must be unique.", "taskID");
                }

                userStateLifetime[taskID] = asyncop;
            }

            // Start the async operation.
            WorkerEventHandler workerDelegate = new WorkerEventHandler(ReceivePkgDimResultsMsg);
            // The receive loop runs on a thread-pool thread through the delegate's BeginInvoke.
            // Progress and completion come back to the caller's context through asyncop.
            workerDelegate.BeginInvoke(asyncop, null, null);
        }

        /// <summary>
        /// Removes package dimensioning results message receive task from task list - terminates
        /// asynchronous package dimensionin results message listener process.
        /// </summary>
        /// <param name="taskID">Task ID to cancel - uniquely identifies task to cancel.</param>        
        public void CancelAsync(object taskID)
        {
            // This lookup happens outside the lock, while the worker thread may be removing the
            // same entry under the lock. An unknown ID does nothing.
            AsyncOperation asyncop = userStateLifetime[taskID] as AsyncOperation;

            if (asyncop != null)
                lock (userStateLifetime.SyncRoot)
                {
                    userStateLifetime.Remove(taskID);
                }
        }

        /// <summary>
        /// Applications can hook or unhook class delegate.
        /// </summary>
        public event PkgDimResultsMsgProgressChangeEventHandler PkgDimResultsMsgProgressChangeEvent
        {
            add { m_ProgressChangeHandler += value; }
            remove { m_ProgressChangeHandler -= value; }
        }

        /// <summary>
        /// This function is posted to the synchronization context from ReceivePkgDimResultsMsg; the data sent
        /// as an input argument is passed on to the application's delegate function so the application program
        /// can monitor progress/update UI.
        /// </summary>
        /// <param name="operationState">An object which contains progress report data.</param>
        private void ReportProgress(object operationState)
        {
            PkgDimResultsMsgProgressEventArgs arg = operationState as PkgDimResultsMsgProgressEventArgs;

            // Raise the event by using the () operator.
            OnProgressChanged(arg);
        }

        /// <summary>
        /// OnProgressChanged is called from ReportProgress.  If an application delegate
        /// is not null, this function passes package dimension reception task progress
        /// information to the application delegate/event handler function.
        /// </summary>
        /// <param name="arg">Progress information - accessor functions are available to to
        /// allow caller to get specific progress data.</param>
        protected void OnProgressChanged(PkgDimResultsMsgProgressEventArgs arg)
        {
            if (m_ProgressChangeHandler != null)
                m_ProgressChangeHandler(arg);
        }

        //Raise RcvPkgDimMsgCompleted to report completion status

        /// <summary>
        /// Applications can hook or unhook the package dimension received message 
        /// completed event CLASS EVENT.
        /// </summary>
        public event RcvPkgDimResultsMsgCompletedEventHandler RcvPkgDimResultsMsgCompleted
        {
            add { m_CompletedHandler += value; }
            remove { m_CompletedHandler -= value; }
        }
        /// <summary>
        /// Generates package dimension received message completion event data so the information can
        /// be passed to the listener's event handler.
        /// </summary>
        /// <param name="nStatus">Package dimension received message completion status.  If this
        /// value is 0, no errors occurred.  If status is -1 an error occurred.</param>
        /// <param name="strCompletionMessage">Completion message</param>
        /// <param name="e">Exception - (in case an exception occured).</param>
        /// <param name="canceled">Cancle flag</param>
        /// <param name="asyncOp">AV6010 package dimension receive message asynchronous operation term.</param>
        private void CompletionMethod(int nStatus, string strCompletionMessage, Exception e, bool canceled,
            AsyncOperation asyncOp)
        {
            // A cancelled task has already been removed by CancelAsync, so only tasks that were
            // not cancelled are removed here.
            if (!canceled)
            {
                lock (userStateLifetime.SyncRoot)
                {
                    userStateLifetime.Remove(asyncOp.UserSuppliedState);
                }
            }

            RcvPkgDimResultsMsgCompleteEventArgs e2 =
                new RcvPkgDimResultsMsgCompleteEventArgs(nStatus, strCompletionMessage,
                e, canceled, asyncOp.UserSuppliedState);

            // The asynchronous operation is completed by calling OperationCompleted in the 
            // proper SynchronizationContext.
            asyncOp.PostOperationCompleted(OnCompletedDelegate, e2);
        }

        /// <summary>This function is invoked when CompletionMethod calls PostOperationCompleted
        /// on the SendOrPostCallback delegate
        /// </summary>
        /// <param name="operationState">Completed event argument</param>
        private void OperationCompleted(object operationState)
        {
            RcvPkgDimResultsMsgCompleteEventArgs arg = operationState as RcvPkgDimResultsMsgCompleteEventArgs;
            OnMeasurementCompleted(arg);
        }

        /// <summary>This function is called from the OperationCompleted function and passes the
        /// completion data to the application's event handler, if any.
        /// </summary>
        /// <param name="arg">Completed event argument (Completion status/message).</param>
        protected void OnMeasurementCompleted(RcvPkgDimResultsMsgCompleteEventArgs arg)
        {
            if (m_CompletedHandler != null)
                m_CompletedHandler(this, arg);
        }

        //Use ProgressChanged(which results in a call to the OnProgressChanged protected function) as a method
        //to give the call caller feedback to the measurement progress

        /// <summary>
        /// This function waits for a package dimensioning results data message from the 
        /// AV6010 Tunnel whose IP addresses are given in the m_InputParams structure.  The received
        /// length, width and height of the parcel are stored in m_PkgDimensionResults.
        /// </summary>
        /// <param name="asyncOp">Asynchronous operation reference</param>
        public virtual void ReceivePkgDimResultsMsg(AsyncOperation asyncOp)
        {

            bool bStatus = false;
            int nCompletionPercent = 0;
            const string c_strFuncHdr = "AV6010 Install -- Receive Package Dimension Results Message";

            //clear tests error collection 
            ResetErrors();

            PkgDimResultsMsgProgressEventArgs eventArgs = null;
            Exception exception = null;

            // The cancelled state is taken once here and again on each poll pass.
            bool bCancelled = asyncOp != null ? TaskCancelled(asyncOp.UserSuppliedState) : false;
            Tunnel hTunnel = m_InputParams.m_hTunnel;
            string strMsg = string.Empty;
            System.DateTime dtStart = System.DateTime.Now;

            double dTimeoutInMSec;
            dTimeoutInMSec = m_InputParams.m_nReceiveMsgTimeoutInMSec;

            System.TimeSpan dtElapsed;
            UdpClient server = null;
            IPEndPoint remoteEndpoint = null;
            try
            {
                IPAddress localAddr = IPAddress.Parse(hTunnel.strLocalIPAddress);
                IPEndPoint localEP = new IPEndPoint(localAddr, m_nBarcodeResultsMessagePort);
                server = new UdpClient();
                // ExclusiveAddressUse is turned off and ReuseAddress is set before Bind. This lets
                // several listeners share the port on this local interface.
                server.ExclusiveAddressUse = false;
                server.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);
                server.Client.Bind(localEP);
                IPAddress addr = IPAddress.Parse(hTunnel.strUDPMultiCastServerIPAddr);
                // The multicast group is joined on the given local interface, so datagrams sent to
                // the group on the shared port reach this socket.
                server.JoinMulticastGroup(addr, localAddr);
                // Receive overwrites this endpoint with the sender's address. Its starting value
                // only supplies the ref argument.
                remoteEndpoint = new IPEndPoint(addr, m_nBarcodeResultsMessagePort);

                bool OperationDone = false;

                do
                {
                    dtElapsed = System.DateTime.Now - dtStart;

                    // Simulation mode waits 5 seconds for a real message before it opens the
                    // manual entry dialog. The dialog is shown on this worker thread, and it ends
                    // the wait whether it returns OK or not.
                    if (AV6010Install.IsDesktopSimulationMode() && (dtElapsed.TotalMilliseconds > 5000))
                    {
                        DeskTopSimulationForm desktopForm = new DeskTopSimulationForm(
                            DeskTopSimulationForm.eFormType.PKG_DIMENSION_WIZARD_TESTING,
                            "Pkg Dimensioning System");

                        if (desktopForm.ShowDialog() == DialogResult.OK)
                        {
                            m_PkgDimensionResults.m_dPkgLengthInUserUnits =
                                desktopForm.PkgDimensionLengthInUserUnits;
                            m_PkgDimensionResults.m_dPkgWidthInUserUnits =
                                desktopForm.PkgDimensionWidthInUserUnits;
                            m_PkgDimensionResults.m_dPkgHeightInUserUnits =
                                desktopForm.PkgDimensionHeightInUserUnits;

                            bStatus = true;
                        }
                        else
                        {
                            // Closing or cancelling the simulation dialog is recorded as
                            // InvalidMsgData, so the completion reports a failure.
                            SetError(eErrorCode.InvalidMsgData, null);
                        }

                        OperationDone = true;
                    }


                    // Available is polled instead of blocking in Receive, so the loop can check
                    // the timeout and the cancel flag every 200 ms.
                    if (server.Available > 0)
                    {
                        Byte[] data = server.Receive(ref remoteEndpoint);

                        // Only datagrams longer than 27 bytes are parsed, because the type field
                        // sits at bytes 13-14, the length field at bytes 25-26 and the payload
                        // starts at byte 27. Shorter datagrams are dropped and waiting goes on.
                        if (data.Length > 27)
                        {
                            //get message type
                            UInt16 nType = data[13];
                            nType <<= 8;
                            nType += data[14];

                            // The payload length is also read big-endian, here from bytes 25 and
                            // 26. GetString below reads that many bytes from offset 27. If the
                            // datagram is shorter than 27 + nRVFLength, GetString throws
                            // ArgumentOutOfRangeException, and the ArgumentException catch records
                            // it as InvalidMsgData.
                            UInt16 nRVFLength = data[25];
                            nRVFLength <<= 8;
                            nRVFLength += data[26];

                            // Only type 18 ends the wait. Datagrams of any other type are ignored,
                            // and the loop keeps polling until a type 18 message, the timeout or a
                            // cancel.
                            if (nType == 18)
                            {
                                // A type 18 message with a payload of 5 bytes or fewer still sets
                                // OperationDone below, but no error is recorded and bStatus stays
                                // false. The completion message then shows an empty error text.
                                if (nRVFLength > 5)
                                {
                                    string strResults = string.Empty;

                                    try
                                    {
                                        // The payload is expected to look like "L x W x H" in
                                        // UTF-8. For example, "12.50x8.00x4.25" splits into three
                                        // parts, which become length 12.5, width 8 and height
                                        // 4.25.
                                        strResults = System.Text.Encoding.UTF8.GetString(data, 27, nRVFLength);

                                        string[] strArray = strResults.Split('x');
                                        // Any other part count, such as two values or a fourth
                                        // 'x', records DimResultStringParamCount and sets no
                                        // result values.
                                        if (strArray.GetLength(0) == 3)
                                        {
                                            m_PkgDimensionResults.m_dPkgLengthInUserUnits =
                                                Convert.ToDouble(strArray[0].Trim(), System.Globalization.CultureInfo.InvariantCulture);
                                            m_PkgDimensionResults.m_dPkgWidthInUserUnits =
                                                Convert.ToDouble(strArray[1].Trim(), System.Globalization.CultureInfo.InvariantCulture);
                                            m_PkgDimensionResults.m_dPkgHeightInUserUnits =
                                                Convert.ToDouble(strArray[2].Trim(), System.Globalization.CultureInfo.InvariantCulture);

                                            bStatus = true;
                                        }
                                        else
                                        {
                                            SetError(eErrorCode.DimResultStringParamCount, null);
                                        }
                                    }
                                    catch (System.ArgumentException exc)
                                    {
                                        // the specified array is null. 
                                        SetError(eErrorCode.InvalidMsgData, exc);
                                    }
                                    catch (System.FormatException exc)
                                    {
                                        // A part of the result text is not a number.
                                        SetError(eErrorCode.ParamConversionError, exc);
                                    }
                                    catch (System.Exception exc)
                                    {
                                        SetError(eErrorCode.GenericException, exc);
                                    }
                                }


                                OperationDone = true;
                            }
                        }
                    }


                    if (!OperationDone)
                    {
                        Thread.Sleep(200);

                        // Progress is elapsed time as a share of the timeout. For example, 3000 ms
                        // of a 10000 ms timeout gives 30. A timeout of 0 makes the division
                        // infinite or NaN, and ToInt32 then throws OverflowException, which the
                        // generic catch records.
                        nCompletionPercent = System.Convert.ToInt32(dtElapsed.TotalMilliseconds * 100 / dTimeoutInMSec);

                        if (nCompletionPercent > 100)
                            nCompletionPercent = 100;
                        if (nCompletionPercent < 0)
                            nCompletionPercent = 0;

                        // The timeout uses the elapsed time taken at the top of this pass, so the
                        // wait can run up to about one 200 ms sleep past the limit.
                        if (dtElapsed.TotalMilliseconds > dTimeoutInMSec)
                        {
                            SetError(eErrorCode.Timeout, null);

                            OperationDone = true;
                        }
                        else if (asyncOp != null)
                        {
                            // A task counts as cancelled once its ID is gone from
                            // userStateLifetime. CancelAsync removes it, and this pass then
                            // records AbortedByUser.
                            bCancelled = TaskCancelled(asyncOp.UserSuppliedState);

                            if (bCancelled == false)
                            {
                                strMsg = "Waiting to receive a package dimension message from Tunnel.";
                                eventArgs = new PkgDimResultsMsgProgressEventArgs(0, strMsg,
                                    nCompletionPercent, asyncOp.UserSuppliedState);

                                // Post the changes back to the synchronization context.
                                asyncOp.Post(OnProgressReportDelegate, eventArgs);
                            }
                            else
                            {
                                SetError(eErrorCode.AbortedByUser, null);

                                OperationDone = true;

                            }
                        }
                    }
                }
                while (OperationDone == false);
            }
            catch (SocketException exc)
            {
                // A socket error of Interrupted is not reported. It gets no message box, no error
                // entry and no exception, so the task ends as a failure with an empty error text.
                if (exc.ErrorCode != (int)SocketError.Interrupted)
                {
                    AV6010Install.AV6010_MessageBox("Caught Socket exception #" + exc.ErrorCode + "\r\n" + exc.ToString(),
                        c_strFuncHdr);
                    SetError(eErrorCode.SocketException, exc);

                    exception = exc;
                }
            }
            catch (System.Exception exc)
            {
                AV6010Install.AV6010_MessageBox("Caught Generic exception.\r\n" + exc.ToString(), c_strFuncHdr);
                SetError(eErrorCode.GenericException, exc);

                exception = exc;
            }
            finally
            {

                // The socket is always closed here, which also leaves the multicast group,
                // whatever way the loop ended.
                if (server != null)
                    server.Close();
                server = null;
                remoteEndpoint = null;

                // Without an AsyncOperation, which is a direct synchronous call, no completion
                // event is raised. The caller then reads the results and the error collection
                // directly.
                if (asyncOp != null)
                {
                    if (bStatus == true)
                    {
                        strMsg = "Package Dimension Message Received OK." +
                            System.Environment.NewLine;
                        strMsg += "Length, Width, Height = " +
                            m_PkgDimensionResults.m_dPkgLengthInUserUnits.ToString("0.00") + ", " +
                            m_PkgDimensionResults.m_dPkgWidthInUserUnits.ToString("0.00") + ", " +
                            m_PkgDimensionResults.m_dPkgHeightInUserUnits.ToString("0.00");

                        if (hTunnel.getConveyor.IsDimensioningModeInches)
                            strMsg += " inches.";
                        else
                            strMsg += " cm";

                        // The cancel flag is read again at completion. If it is true,
                        // CompletionMethod leaves userStateLifetime alone, because CancelAsync
                        // already removed the entry.
                        CompletionMethod(0, strMsg, exception,
                            TaskCancelled(asyncOp.UserSuppliedState), asyncOp);
                    }
                    else
                    {
                        string strError = string.Empty;
                        // This pops the most recent error off the collection, so that error is no
                        // longer there afterwards. RcvPkgDimResultsMsgSuccess can then turn true
                        // if it was the only error.
                        GetErrorStatus(out strError);

                        strMsg = "Package Dimension Message Received Failed." +
                            System.Environment.NewLine +
                            "Error: " + strError;
                        CompletionMethod(-1, strMsg, exception,
                            TaskCancelled(asyncOp.UserSuppliedState), asyncOp);
                    }
                }

            }
        }

        /// <summary>
        /// Initializes two member SendOrPostCallback delegates prepared to execute in the synchronization context:
        /// one for progress reports and one for task completion.
        /// </summary>
        protected virtual void InitializeDelegates()
        {
            OnProgressReportDelegate =
                new SendOrPostCallback(ReportProgress);

            // Create the delegate that invokes methods for the task completion delegate
            OnCompletedDelegate = new SendOrPostCallback(OperationCompleted);
        }

        /// <summary>
        /// Given asynchronous task ID, this function indicates if the ID query is unknown (not in list) or
        /// is still within the pending task list - the task may or may not be cancelled, so it did not 
        /// finsh yet.
        /// </summary>
        /// <param name="taskID">Task ID to cancel - uniquely identifies task to cancel.</param>        
        private bool TaskCancelled(object taskID)
        {
            // A missing key returns null from HybridDictionary, so any ID that is not pending
            // counts as cancelled. That includes IDs that already completed.
            return userStateLifetime[taskID] == null;
        }


        /// <summary>
        /// Encapsulates an error code and its description that are stored in the error collection.
        /// </summary>
        private class DataCaptureError
        {
            public eErrorCode m_errorCode;
            public string m_strErrorDesc;
        }

        /// <summary>
        /// Set data caputre error/warning - add to the error collection.
        /// </summary>
        /// <param name="errorCode">Error code - see eErrorCode enumeration</param>
        /// <param name="ex">Exception that caused the error (may be null)</param>
        /// <returns>Returns the number of errors in the error collection.</returns>
        private int SetError(eErrorCode errorCode, Exception ex)
        {
            DataCaptureError error = new DataCaptureError();
            error.m_errorCode = errorCode;
            error.m_strErrorDesc = string.Empty;

            switch (errorCode)
            {
                case eErrorCode.NoError:
                    {
                        error.m_strErrorDesc = "No error.";
                        break;
                    }

                case eErrorCode.InvalidParam1:
                    {
                        error.m_strErrorDesc = "Function parameter #1 is invalid.";
                        break;
                    }

                case eErrorCode.InvalidParam2:
                    {
                        error.m_strErrorDesc = "Function parameter #2 is invalid.";
                        break;
                    }

                case eErrorCode.Timeout:
                    {
                        error.m_strErrorDesc = "Receive package dimension message aborted due to time-out.";
                        break;
                    }

                case eErrorCode.AbortedByUser:
                    {
                        error.m_strErrorDesc = "Receive package dimension message aborted by user.";
                        break;
                    }

                case eErrorCode.SocketException:
                    {
                        error.m_strErrorDesc = "Caught socket exception.";
                        if (ex != null)
                        {
                            error.m_strErrorDesc += System.Environment.NewLine;
                            error.m_strErrorDesc += ex.ToString();
                        }
                        break;
                    }


                case eErrorCode.GenericException:
                    {
                        error.m_strErrorDesc = "Caught exception.";
                        if (ex != null)
                        {
                            error.m_strErrorDesc += System.Environment.NewLine;
                            error.m_strErrorDesc += ex.ToString();
                        }
                        break;
                    }

                case eErrorCode.DimResultStringParamCount:
                    {
                        error.m_strErrorDesc = "Dimension result message does not contain three parameters.";
                        break;
                    }

                case eErrorCode.InvalidMsgData:
                    {
                        error.m_strErrorDesc = "Failed to convert results message byte array to a string.";
                        if (ex != null)
                        {
                            error.m_strErrorDesc += System.Environment.NewLine;
                            error.m_strErrorDesc += ex.ToString();
                        }
                        break;
                    }


                case eErrorCode.ParamConversionError:
                    {
                        error.m_strErrorDesc = "Failed to convert a dimension result string to a number.";
                        if (ex != null)
                        {
                            error.m_strErrorDesc += System.Environment.NewLine;
                            error.m_strErrorDesc += ex.ToString();
                        }
                        break;
                    }

                default:
                    {
                        error.m_strErrorDesc = "Error: " + errorCode.ToString() +
                            " description is not defined.";
                        break;
                    }
            }

            m_DataCollectionErrors.Add(error);

            // Errors are kept in order, and GetErrorStatus takes them back newest first.
            return m_DataCollectionErrors.Count;
        }

        /// <summary>
        /// This function indicates if no errors were recorded and if function completed 
        /// successfully.
        /// </summary>
        /// <returns>Returns true if no errors are found.  Otherwise false is returned.</returns>
        public bool RcvPkgDimResultsMsgSuccess
        {
            get { return (m_DataCollectionErrors.Count == 0); }
        }

        /// <summary>
        /// Get data capture error information - if no errors, NoError (eErrorCode) is
        /// returned, otherwise the topmost most recent error is removed from the error collection and returned
        /// to the caller along with the error description the caller can display.
        /// </summary>
        /// <param name="strErrorDesc">Receives error description</param>
        /// <returns>Returns error code (eErrorCode).  eErrorCode.NoError indicates there
        /// is no error - there's an empty error collection.</returns>
        public eErrorCode GetErrorStatus(out string strErrorDesc)
        {
            eErrorCode errorCode = eErrorCode.NoError;
            strErrorDesc = string.Empty;

            if (m_DataCollectionErrors.Count > 0)
            {
                // The newest error is returned and removed from the collection. Calling this
                // repeatedly drains the errors in reverse order until it returns NoError.
                int nTopErrorIndex = m_DataCollectionErrors.Count - 1;
                DataCaptureError error = (DataCaptureError)m_DataCollectionErrors[nTopErrorIndex];
                m_DataCollectionErrors.RemoveAt(nTopErrorIndex);

                strErrorDesc = error.m_strErrorDesc;
                errorCode = error.m_errorCode;
            }

            return errorCode;
        }

        /// <summary>
        /// This function resets software error collection.
        /// </summary>
        public void ResetErrors()
        {
            m_DataCollectionErrors.Clear();
        }
    }
}
