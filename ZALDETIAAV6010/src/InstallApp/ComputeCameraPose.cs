/*
 * Runs a camera pose calculation in a native library on a pool thread and reports its progress and
 * completion back through AsyncOperation to the thread that started it.
 * DoCameraPoseCalculationAsync registers the caller's task ID in userStateLifetime and starts
 * DoCameraPoseCalculation. That method hands the native call a GCHandle to this instance and a
 * static progress callback. The callback uses the handle to find the instance, checks whether the
 * ID is still registered, and posts progress to PoseProgressChange. At the end, CompletionMethod
 * unregisters the ID and posts ComputePoseCompleted. Cancelling only removes the ID, which both
 * paths read as "cancelled".
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Collections.Specialized;
using System.Threading.Tasks;
using System.Runtime.InteropServices;

namespace ZALDETIA.AV6010.InstallApp
{
    // This component wraps the camera pose utility library so that the caller
    // can run the calculation asynchronously and receive progress and completion events.

    public class ComputeCameraPose
    {
        #region Constructors
        public ComputeCameraPose()
        {
            // The two SendOrPostCallback fields must be set before any operation posts, because
            // ReportProgress and MeasurementCompleted are reached only through them.
            InitializeDelegates();
        }

        #endregion Constructors

        #region Events
        /// <summary>
        /// Progress handlers receive only the event args, with no sender, unlike the completion
        /// handler.
        /// </summary>
        public delegate void ComputePoseProgressChangeEventHandler(ComputePoseProgressChangeEventArgs arg);
        public event ComputePoseProgressChangeEventHandler PoseProgressChange;

        public delegate void ComputePoseCompletedEventHandler(object sender, ComputePoseCompletedEventArgs arg);
        public event ComputePoseCompletedEventHandler ComputePoseCompleted;

        #region EventArgs
        public class ComputePoseProgressChangeEventArgs : ProgressChangedEventArgs
        {
            /// <summary>
            /// Status is always 0 for the args this class builds in UpdatePoseUtilityProgress.
            /// </summary>
            private int m_nStatus;
            private string m_strProgressMsg;

            public ComputePoseProgressChangeEventArgs(
                int nStatus,
                string strStatusMessage,
                int progressPercentage,
                object userToken)
                : base(progressPercentage, userToken)
            {
                m_nStatus = nStatus;
                m_strProgressMsg = strStatusMessage;
            }

            public int Status
            {
                get
                {
                    return m_nStatus;
                }
            }

            public string ProgressMessage
            {
                get
                {
                    return m_strProgressMsg;
                }
            }
        }


        public class ComputePoseCompletedEventArgs : AsyncCompletedEventArgs
        {
            private int m_nStatus;

            public ComputePoseCompletedEventArgs(
                int nStatus,
                Exception e,
                bool canceled,
                object state)
                : base(e, canceled, state)
            {
                // DoCameraPoseCalculation always passes 0 here, so a failure shows up only through
                // Error, and a cancel through Cancelled.
                m_nStatus = nStatus;
            }

            public int Status
            {
                get
                {
                    return m_nStatus;
                }
            }
        }

        #endregion EventArgs
        #endregion Events


        // This method is invoked via the AsyncOperation object,
        // so it is guaranteed to be executed on the correct thread.
        private void MeasurementCompleted(Object operationState)
        {
            // If the state is not a ComputePoseCompletedEventArgs, the cast yields null and
            // handlers receive null args.
            ComputePoseCompletedEventArgs arg = operationState as ComputePoseCompletedEventArgs;
            OnMeasurementCompleted(arg);
        }


        // This method is invoked via the AsyncOperation object,
        // so it is guaranteed to be executed on the correct thread.
        protected void OnMeasurementCompleted(ComputePoseCompletedEventArgs arg)
        {
            if (ComputePoseCompleted != null)
            {
                ComputePoseCompleted(this, arg);
            }
        }


        // This method is invoked via the AsyncOperation object,
        // so it is guaranteed to be executed on the correct thread.
        private void ReportProgress(object operationState)
        {
            ComputePoseProgressChangeEventArgs e = operationState as ComputePoseProgressChangeEventArgs;
            OnProgressChanged(e);
        }


        protected void OnProgressChanged(ComputePoseProgressChangeEventArgs arg)
        {
            if (PoseProgressChange != null)
            {
                PoseProgressChange(arg);
            }
        }


        private void CompletionMethod(int nStatus, Exception e, bool canceled, AsyncOperation asyncOp)
        {
            // When the task was cancelled, CancelAsync has already removed the ID. Removing it
            // here frees the ID so a later call can reuse it.
            if (!canceled)
            {
                lock (userStateLifetime.SyncRoot)
                {
                    userStateLifetime.Remove(asyncOp.UserSuppliedState);
                }
            }

            ComputePoseCompletedEventArgs completedEventArgs = new ComputePoseCompletedEventArgs(nStatus, e, canceled, asyncOp.UserSuppliedState);
            // PostOperationCompleted runs MeasurementCompleted on the captured context and ends
            // the operation. asyncOp must not be posted to after this.
            asyncOp.PostOperationCompleted(OnCompletedDelegate, completedEventArgs);
        }

        private bool TaskCancelled(object taskID)
        {
            // The HybridDictionary indexer returns null for a missing key, so an ID removed by
            // CancelAsync or by completion counts as cancelled.
            return (userStateLifetime[taskID] == null);
        }

        public virtual void DoCameraPoseCalculationAsync(string strInputParamFileName, object taskID)
        {
            // CreateOperation captures the caller's SynchronizationContext, so later posts run on
            // that thread. The field keeps only the most recent operation, and the progress
            // callback reads it.
            m_hAsyncOperation = AsyncOperationManager.CreateOperation(taskID);

            lock (userStateLifetime.SyncRoot)
            {
                if (userStateLifetime.Contains(taskID))
                {
                    throw new ArgumentException("Task ID parameter must be unique.", "taskID");
                }

                // Presence in the dictionary means the task is live; removing the entry is how
                // cancellation is signalled.
                userStateLifetime[taskID] = m_hAsyncOperation;
            }

            WorkerEventHandler workerDelegate = new WorkerEventHandler(DoCameraPoseCalculation);
            // BeginInvoke runs the worker on a thread-pool thread. No callback or state is given,
            // so results come back only through the posted events.
            workerDelegate.BeginInvoke(strInputParamFileName, m_hAsyncOperation, null, null);
        }

        public void CancelAsync(object taskID)
        {
            // Cancelling does not stop the native call. It only unregisters the ID, which
            // suppresses later progress and makes the completion report canceled as true.
            AsyncOperation asyncOp = userStateLifetime[taskID] as AsyncOperation;

            if (asyncOp != null)
            {
                lock (userStateLifetime.SyncRoot)
                {
                    userStateLifetime.Remove(taskID);
                }
            }
        }


        private void DoCameraPoseCalculation(string strInputParamFileName, AsyncOperation asyncOp)
        {
            Exception e = null;

            // The delegate is kept in a field so it stays alive while the native library holds a
            // pointer to it.
            m_pFNProgressCallbackDelgate = new FPTR_Progress(UpdatePoseUtilityProgress);

            // The handle lets native code pass this instance back as an IntPtr. It is freed once
            // ComputeCameraPose returns, so the callback may use it only during that call.
            GCHandle hThis = GCHandle.Alloc(this);
            try
            {
                CameraPoseUtilLibWrapper.SetProgressCallbackFn(m_pFNProgressCallbackDelgate);
                CameraPoseUtilLibWrapper.ComputeCameraPose(GCHandle.ToIntPtr(hThis), strInputParamFileName);
            }
            catch (Exception exceptionVar)
            {
                // The exception is shown to the user and also returned to subscribers as the
                // completion's Error.
                AV6010Install.AV6010_ErrorMessageBox("DoCameraPoseCalculation(...) caught exception." + Environment.NewLine + exceptionVar.ToString());
                e = exceptionVar;
            }
            hThis.Free();

            if (asyncOp != null)
            {
                // Completion is posted whether the call succeeded, failed or was cancelled. The
                // cancelled flag is read from the dictionary at this point.
                this.CompletionMethod(0, e, TaskCancelled(asyncOp.UserSuppliedState), asyncOp);
            }
        }


        private static void UpdatePoseUtilityProgress(IntPtr hThis, int nPercentComplete, string strProgessMsg)
        {
            // The native library passes back the IntPtr from GCHandle.ToIntPtr, which turns the
            // static callback back into the instance.
            ComputeCameraPose hComputeCameraPose = (ComputeCameraPose)GCHandle.FromIntPtr(hThis).Target;
            if (hComputeCameraPose.m_hAsyncOperation == null)
            {
                return;
            }
            // Cancellation is checked on every callback, so progress events stop as soon as
            // CancelAsync removes the ID.
            hComputeCameraPose.m_bAsyncTaskCancelled = hComputeCameraPose.TaskCancelled(hComputeCameraPose.m_hAsyncOperation.UserSuppliedState);
            if (!hComputeCameraPose.m_bAsyncTaskCancelled)
            {
                // Track progress of calculation
                if (nPercentComplete < 0)
                {
                    // The percentage is clamped to 0–100 before it reaches
                    // ProgressChangedEventArgs. For example, -5 becomes 0 and 130 becomes 100.
                    nPercentComplete = 0;
                }
                if (nPercentComplete > 100)
                {
                    nPercentComplete = 100;
                }
                ComputePoseProgressChangeEventArgs ePoseProgress = new ComputePoseProgressChangeEventArgs(0, strProgessMsg, nPercentComplete, hComputeCameraPose.m_hAsyncOperation.UserSuppliedState);
                // Post queues ReportProgress on the captured context rather than raising the event
                // on the native calling thread.
                hComputeCameraPose.m_hAsyncOperation.Post(hComputeCameraPose.OnProgressReportDelegate, ePoseProgress);
            }
        }


        #region delegate method variables
        /// <summary>
        /// The signature matches DoCameraPoseCalculation so that method can be started through
        /// BeginInvoke.
        /// </summary>
        private delegate void WorkerEventHandler(string strInputParamFileName, AsyncOperation m_hAsyncOperation);
        private SendOrPostCallback OnProgressReportDelegate;
        private SendOrPostCallback OnCompletedDelegate;
        #endregion delegate method variables


        protected virtual void InitializeDelegates()
        {
            OnProgressReportDelegate = new SendOrPostCallback(this.ReportProgress);
            OnCompletedDelegate = new SendOrPostCallback(this.MeasurementCompleted);
        }


        #region private variables
        /// <summary>
        /// Maps each task ID to its AsyncOperation. Writes take the SyncRoot lock, and a missing
        /// entry means finished or cancelled.
        /// </summary>
        private HybridDictionary userStateLifetime = new HybridDictionary();
        private AsyncOperation m_hAsyncOperation;
        private bool m_bAsyncTaskCancelled;
        private FPTR_Progress m_pFNProgressCallbackDelgate;
        #endregion private variables
    }   // end class ComputeCameraPose
}       // end namespace
