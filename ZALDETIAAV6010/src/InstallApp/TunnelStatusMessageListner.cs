/*
 * Listens on UDP port 10002 for multicast status datagrams from tunnel devices, building a table
 * of device MAC IDs mapped to their IP addresses. CreateDeviceMACIDCollectionAsync registers a
 * task ID in userStateLifetime and runs CreateDeviceMACIDCollection on a thread-pool thread. The
 * worker reports text and percentage through AsyncOperation.Post, which reaches
 * OnProgressReportDelegate. It ends through CompletionMethod, which posts to OnCompletedDelegate,
 * so both events are raised in the caller's synchronization context. CancelAsync removes the task
 * ID from the dictionary. The worker polls for that removal through TaskCancelled, so that
 * dictionary is the only cancel signal shared between the threads.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Specialized;

namespace ZALDETIA.AV6010.InstallApp
{
    public class TunnelStatusMessageListner
    {        
        /// <summary>
        /// Supplies the local NIC address and the multicast group address used when binding and
        /// joining.
        /// </summary>
        private Tunnel m_hTunnel;

        /// <summary>
        /// Progress payload; every post from the worker carries Status 0 and the text gathered
        /// since the previous post.
        /// </summary>
        public class TunnelStatusMessageProgressChangeEventArgs : ProgressChangedEventArgs
        {
            private int m_nStatus;
            private String m_strStatusMessage;

            public TunnelStatusMessageProgressChangeEventArgs(int nStatus, String strStatusMsg, int progressPercentage, Object userToken)
                : base(progressPercentage, userToken)
            {
                m_nStatus = nStatus;
                m_strStatusMessage = strStatusMsg;
            }

            public int Status
            {
                get { return m_nStatus; }
            }

            public String Message
            {
                get { return m_strStatusMessage; }
            }
        };



        /// <summary>
        /// Completion payload; Status is 0, or -100 with a cancel message if the task was cancelled
        /// while listening.
        /// </summary>
        public class TunnelStatusMessageCompletedEventArgs : AsyncCompletedEventArgs
        {
            int m_nStatus;
            String m_strStatusMessage;

            public TunnelStatusMessageCompletedEventArgs(int nStatus, String strStatusMessage, Exception e, bool canceled, Object state)
                : base(e, canceled, state)
            {
                m_nStatus = nStatus;
                m_strStatusMessage = strStatusMessage;
            }
            public int Status
            {
                get
                {
                    return m_nStatus;
                }
            }

            public String StatusMessage
            {
                get
                {
                    return m_strStatusMessage;
                }
            }
        };

        /// <summary>
        /// The progress handler receives no sender argument, unlike the completed handler below.
        /// </summary>
        public delegate void TunnelStatusMessageProgressChangeEventHandler(TunnelStatusMessageProgressChangeEventArgs arg);
        public delegate void TunnelStatusMessageCompletedEventHandler(object sender, TunnelStatusMessageCompletedEventArgs arg);

        public event TunnelStatusMessageProgressChangeEventHandler TunnelStatusMessageProgressChange;
        public event TunnelStatusMessageCompletedEventHandler TunnelStatusMessageCompleted;

        /// <summary>
        /// Maps each live task ID to its AsyncOperation; a missing key means cancelled or finished,
        /// and every access to it below, except the read in CancelAsync, is serialized on SyncRoot.
        /// </summary>
        private HybridDictionary userStateLifetime = new HybridDictionary();

        /// <summary>
        /// InitializeDelegates must run here, because the worker posts through the two callback
        /// fields it sets.
        /// </summary>
        public TunnelStatusMessageListner(Tunnel hTunnel)
        {
            m_hTunnel = hTunnel;
            InitializeDelegates();
        }
       

        /// <summary>
        /// Virtual, so a subclass that overrides it must still assign both callbacks, or posting
        /// will pass null callbacks.
        /// </summary>
        protected virtual void InitializeDelegates()
        {
            OnProgressReportDelegate = new SendOrPostCallback(ReportProgress);
            OnCompletedDelegate = new SendOrPostCallback(TunnelStatusCompleted);
        }



        // This method is invoked via the AsyncOperation object,
        // so it is guaranteed to be executed on the correct thread.
        private void TunnelStatusCompleted(Object operationState)
        {
            // A null payload is passed on unchanged if the posted object is of another type.
            TunnelStatusMessageCompletedEventArgs e =
                operationState as TunnelStatusMessageCompletedEventArgs;

            OnListenMessageCompleted(e);
        }
        
        /// <summary>
        /// The null check skips raising the event when no handler is attached.
        /// </summary>
        protected void OnListenMessageCompleted(TunnelStatusMessageCompletedEventArgs arg)
        {
            if (TunnelStatusMessageCompleted != null)
            {
                TunnelStatusMessageCompleted(this, arg);
            }
        }
        
        private void ReportProgress(Object operationState)
        {
            TunnelStatusMessageProgressChangeEventArgs e =
                operationState as TunnelStatusMessageProgressChangeEventArgs;

            OnProgressChanged(e);
        }
        
        
        protected void OnProgressChanged(TunnelStatusMessageProgressChangeEventArgs arg)
        {
            if (TunnelStatusMessageProgressChange != null)
            {
                TunnelStatusMessageProgressChange(arg);
            }
        }

        /// <summary>
        /// Runs on the worker thread as the last step of every async run, including runs that end
        /// in an exception.
        /// </summary>
        private void CompletionMethod(
            int nStatus,
            String strStatusMessage,
            Exception e,
            Boolean canceled,
            AsyncOperation asyncOp)
        {
            // A cancelled task was already removed by CancelAsync, so only a normal finish removes
            // the entry here.
            if (!canceled)
            {
                lock (userStateLifetime.SyncRoot)
                {
                    userStateLifetime.Remove(asyncOp.UserSuppliedState);
                }
            }


            // PostOperationCompleted ends the AsyncOperation, so no progress can be posted through
            // asyncOp after this.
            TunnelStatusMessageCompletedEventArgs completedEventArgs = new TunnelStatusMessageCompletedEventArgs(nStatus, strStatusMessage, e, canceled, asyncOp.UserSuppliedState);
            asyncOp.PostOperationCompleted(OnCompletedDelegate, completedEventArgs);                            
        }



        /// <summary>
        /// True both after CancelAsync and after CompletionMethod has removed the entry, so callers
        /// must test it before completion.
        /// </summary>
        private bool TaskCancelled(Object taskID)
        {
            return (userStateLifetime[taskID] == null);
        }






        /// <summary>
        /// Its ref parameter lets BeginInvoke carry the caller's Hashtable; entries are added to
        /// that same object in place.
        /// </summary>
        delegate int WorkerEventHandler(
            ref Hashtable collectionOfMACIDs,
            AsyncOperation asyncOp);



        /// <summary>
        /// Returns the number of distinct MAC IDs heard during a fixed listening window; the table
        /// is cleared first, so earlier entries never survive.
        /// </summary>
        private int CreateDeviceMACIDCollection(ref Hashtable collectionOfMACIDs, AsyncOperation asyncOp)
        {
            collectionOfMACIDs.Clear();
            String strMACID = String.Empty;
            String strIPAddress = String.Empty;
            UdpClient udpMyClient = null;            

            IPEndPoint remoteHostIPEndPoint = null;

            string strMessageBoxCaption = "AV6010 Install -- Tunnel Device Status Message Listner";
            bool bUseMultiCast = true;
            TunnelStatusMessageProgressChangeEventArgs pcArg = null;
            Exception e = null;
            // With no AsyncOperation (a synchronous call), cancellation cannot happen and no
            // progress or completion is posted.
            bool canceled = (asyncOp != null)? TaskCancelled(asyncOp.UserSuppliedState) : false;

            // For TestMode Status & Message
            int nStatus = 0;
            String strStatus = String.Empty;

            // Listen for (all) Tunnel Messages (hoping to spot the ScanHead heartbeat message)
            string strMsg = "Listening for tunnel heartbeat / status messages." + Environment.NewLine;
            // The window is 2000 ms in desktop simulation mode and 8000 ms otherwise; the progress
            // percentages below are scaled to it.
            int nMaxListenTimeForHeartBeatMsgInMS = AV6010Install.IsDesktopSimulationMode() ? 2000 : 8000;
            try
            {
                IPAddress nicIPAddress = IPAddress.Parse(m_hTunnel.strLocalIPAddress);
                IPEndPoint nicIPEndPoint = new IPEndPoint(nicIPAddress, 10002);
                udpMyClient = new UdpClient();
                udpMyClient.ExclusiveAddressUse = false;
                // ReuseAddress must be set before Bind so that other listeners on the same machine
                // can also bind port 10002.
                udpMyClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);
                udpMyClient.Client.Bind(nicIPEndPoint);

                IPAddress multiCastIPAddress = IPAddress.Parse(m_hTunnel.strUDPMultiCastServerIPAddr);


                if (bUseMultiCast)
                {
                    // Membership is tied to the chosen NIC, so datagrams sent to the group arrive
                    // through that interface.
                    udpMyClient.JoinMulticastGroup(multiCastIPAddress, nicIPAddress);
                }

                // Receive overwrites this endpoint with each sender's address; its starting value
                // only satisfies the ref parameter.
                remoteHostIPEndPoint = new IPEndPoint(multiCastIPAddress, 10002);

                // Acquisition & Process start times.
                DateTime startAcquisition = DateTime.Now;
                TimeSpan acquisitionTimeInMS = TimeSpan.Zero;
                DateTime startProgress = DateTime.Now;
                TimeSpan progressTimeInMS = TimeSpan.Zero;
                
                String strDeviceScanHeadCameraMsgString = String.Empty;

                // Polls Available rather than blocking in Receive, so the loop can check elapsed
                // time and cancellation on every pass.
                do
                {
                    if (udpMyClient.Available > 0)
                    {
                        int nulIndex = 0;
                        Byte[] udpMessageReceivedInBytes = udpMyClient.Receive(ref remoteHostIPEndPoint);
                        // Only two datagram sizes are parsed: exactly 69 bytes (reported as a
                        // RangeFinder) or 191 bytes or more (reported as a Camera); all other
                        // sizes are read and discarded.
                        if ((udpMessageReceivedInBytes.Length == 69) ||
                            (udpMessageReceivedInBytes.Length >= 191))
                        {
                            //  Scan Head is online
                            if (udpMessageReceivedInBytes.Length == 69)
                            {
                                // MAC text occupies bytes 1 to 18 and IP text bytes 19 to 33; each
                                // is cut at its first NUL, so padded fields yield only the
                                // characters before it.
                                strMACID = Encoding.ASCII.GetString(
                                    udpMessageReceivedInBytes,
                                    1,
                                    18);

                                nulIndex = strMACID.IndexOf('\0');
                                if (nulIndex >= 0) strMACID = strMACID.Remove(nulIndex);

                                strIPAddress = Encoding.ASCII.GetString(
                                    udpMessageReceivedInBytes,
                                    19,
                                    15);

                                nulIndex = strIPAddress.IndexOf('\0');
                                if (nulIndex >= 0) strIPAddress = strIPAddress.Remove(nulIndex);

                                strDeviceScanHeadCameraMsgString = "RangeFinder detected with MAC ID: " + strMACID + " and IP Address of: " + strIPAddress + Environment.NewLine;
                            }
                            else if (udpMessageReceivedInBytes.Length >= 191)
                            {
                                // In the longer message the MAC text starts at byte 60 and the IP
                                // text at byte 78, with the same NUL trimming.
                                strMACID = Encoding.ASCII.GetString(
                                    udpMessageReceivedInBytes,
                                    60,
                                    18);

                                nulIndex = strMACID.IndexOf('\0');
                                if (nulIndex >= 0) strMACID = strMACID.Remove(nulIndex);

                                strIPAddress = Encoding.ASCII.GetString(
                                    udpMessageReceivedInBytes,
                                    78,
                                    15);

                                nulIndex = strIPAddress.IndexOf('\0');
                                if (nulIndex >= 0) strIPAddress = strIPAddress.Remove(nulIndex);
                                strDeviceScanHeadCameraMsgString = "Camera detected with MAC ID: " + strMACID + " and IP Address of: " + strIPAddress + Environment.NewLine;
                            }

                            // Repeated heartbeats from one device are ignored: the first IP seen
                            // for a MAC is kept, and its line is reported once.
                            if (collectionOfMACIDs.ContainsKey(strMACID) == false)
                            {
                                strMsg += strDeviceScanHeadCameraMsgString;
                                collectionOfMACIDs.Add(strMACID, strIPAddress);                                

                            }                            
                        }
                    }
                    // Elapsed time is updated whether or not a datagram arrived, so the loop ends
                    // on schedule even on a silent network.
                    acquisitionTimeInMS = DateTime.Now - startAcquisition;

                    if (asyncOp != null)
                    {
                        canceled = TaskCancelled(asyncOp.UserSuppliedState);
                        if (canceled == false)
                        {
                            progressTimeInMS = DateTime.Now - startProgress;
                            // strMsg starts with the listening banner, so the first pass posts at
                            // once; afterwards a post happens when new device text exists or every
                            // 500 ms.
                            if ((strMsg != String.Empty) || (progressTimeInMS.TotalMilliseconds > 500.0))
                            {
                                // Elapsed milliseconds are cast to int before scaling: at 3000 ms
                                // of an 8000 ms window, 3000 * 100 / 8000 = 37, and values past
                                // the window are clamped to 100.
                                int percent = (int)acquisitionTimeInMS.TotalMilliseconds * 100 / nMaxListenTimeForHeartBeatMsgInMS;
                                percent = percent > 100 ? 100 : percent;
                                pcArg = new TunnelStatusMessageProgressChangeEventArgs(0, strMsg, percent, asyncOp.UserSuppliedState);
                                asyncOp.Post(this.OnProgressReportDelegate, pcArg);
                                startProgress = DateTime.Now;
                                // Clearing the text lets the next post carry only devices found
                                // since this one.
                                strMsg = String.Empty;
                            }
                        }
                        else
                        {
                            // Cancellation does not leave the loop: listening continues to the
                            // time limit, but progress posts stop and the final status becomes
                            // -100.
                            strStatus = String.Format("Listen for tunnel status is cancelled by user.");
                            nStatus = -100;
                        }
                    }
                    else
                    {
                        // Only the synchronous path pauses 20 ms between polls.
                        System.Threading.Thread.Sleep(20);
                    }

                } while (acquisitionTimeInMS.TotalMilliseconds < nMaxListenTimeForHeartBeatMsgInMS);
            }            
            catch (SocketException e2)
            {
                int nCode = e2.ErrorCode;
                // Error 10004 is passed over without a message; 10048 gets the port-conflict text,
                // and any other code shows the raw exception.
                if (nCode != 10004)
                {
                    if (nCode == 10048)
                    {
                        MessageBox.Show("Caught Socket exception #" + e2.ErrorCode.ToString() + "\r\nConflict with another app for use of port #10002.\r\n" + e2.ToString(), strMessageBoxCaption);
                    }
                    else
                    {
                        MessageBox.Show("Caught Socket exception #" + e2.ErrorCode.ToString() + "\r\n" + e2.ToString(), strMessageBoxCaption);
                    }
                }
            }
            catch(Exception e1)
            {
                MessageBox.Show("Caught Generic exception.\r\n" + e1.ToString(), strMessageBoxCaption);
            }
            finally
            {
                // Closing the socket in finally releases port 10002 and the multicast membership
                // on every exit path.
                if (udpMyClient != null)
                {
                    udpMyClient.Close();
                }
                udpMyClient = null;
                remoteHostIPEndPoint = null;
                                                
                // Cancellation is sampled before CompletionMethod removes the entry, so it
                // reflects a CancelAsync call and not normal completion.
                if (asyncOp != null)
                {
                    // Report completion
                    this.CompletionMethod(
                        nStatus,
                        strStatus,
                        e,
                        TaskCancelled(asyncOp.UserSuppliedState),
                        asyncOp);
                }
            }


            // In the async path this return value is discarded, because BeginInvoke is never
            // matched by EndInvoke; callers read the count from the Hashtable.
            return collectionOfMACIDs.Count;
        }


        /// <summary>
        /// Returns at once; the caller's Hashtable is filled on a background thread, and its
        /// contents are final only once TunnelStatusMessageCompleted is raised.
        /// </summary>
        public virtual void CreateDeviceMACIDCollectionAsync(ref Hashtable collectionOfMACIDs, object taskID)
        {
            // Create an AsyncOperation to get tunnel driver status messages
            AsyncOperation asyncOp = AsyncOperationManager.CreateOperation(taskID);

            // Multiple threads will access the task dictionary, so it must be locked to serialize access
            lock (userStateLifetime.SyncRoot)
            {
                // A task ID still registered means an earlier run with it is still active, and it
                // is rejected with ArgumentException.
                if (userStateLifetime.Contains(taskID))
                {
                    throw new ArgumentException("Task ID parameter must be unique.", "taskID");
                }

                // The entry must exist before the worker starts, or its first TaskCancelled check
                // would report the task as cancelled.
                userStateLifetime[taskID] = asyncOp;
            }

            // Start the asynchronous operation.

            // Start the worker delegate running asynchronously
            WorkerEventHandler workerDelegate = new WorkerEventHandler(CreateDeviceMACIDCollection);
            // The null callback and state mean nothing observes the delegate's end; results flow
            // only through the posted events.
            workerDelegate.BeginInvoke(ref collectionOfMACIDs, asyncOp, null, null);
        }

        // When user cancels, mark the asyncop object as cancelled & remove it from the collection.
        public void CancelAsync(Object taskID)
        {
            // An unknown or already finished task ID finds no operation and is ignored.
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
        /// Both callbacks are assigned in InitializeDelegates and handed to AsyncOperation, which
        /// invokes them in the captured context.
        /// </summary>
        SendOrPostCallback OnProgressReportDelegate;
        SendOrPostCallback OnCompletedDelegate;
    }
}
