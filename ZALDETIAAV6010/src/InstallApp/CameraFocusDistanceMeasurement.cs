/*
 * Measures how far a camera is focused from a bar-space target by sweeping the camera's focus
 * mirror, scoring each image with the focus-quality library, and fitting a curve to the scores. A
 * caller starts a measurement with MeasureObjectFocalDistanceAsync, which records the task in a
 * shared dictionary and runs the worker on a thread-pool thread. The worker runs a coarse
 * eight-step sweep with a gain search, then a fine 400-mil sweep around the coarse peak, fits a
 * fourth-order polynomial and locates its peak. Progress and completion go back through the
 * AsyncOperation, so the two public events fire on the caller's synchronization context.
 * CancelAsync removes the task ID from the dictionary, and the worker polls that dictionary
 * between captures.
 */
using System;
using System.Threading;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Specialized;
using System.Diagnostics;
using ZALDETIA.AV6010.FocusQualityDLLLayer;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Class to compute a camera's focus distance to an object using FST techniques.
    /// </summary>
    public class CameraFocusDistanceMeasurement
    {
        #region Local declarations
        /// <summary>
        /// Camera shared by every method here: it supplies working-distance limits and DPI, moves
        /// the focus mirror, returns images, sets gain and zoom, and gives access to the main form
        /// for messages.
        /// </summary>
        private Camera m_hCamera;
        /// <summary>
        /// Maps each caller-supplied task ID to its AsyncOperation. A missing key means the task
        /// was cancelled or has completed, which is how TaskCancelled decides. Access from
        /// different threads is serialized on SyncRoot.
        /// </summary>
        private HybridDictionary userStateLifetime = new HybridDictionary();

        /// <summary>
        /// Both callbacks are built once in InitializeDelegates and handed to the AsyncOperation,
        /// which runs them on the context that was captured when the operation was created.
        /// </summary>
        private SendOrPostCallback OnProgressReportDelegate;
        private SendOrPostCallback OnCompletedDelegate;

        /// <summary>
        /// Capacity of every score and position array in the sweeps; the fine sweep also stops
        /// adding samples once this count is reached.
        /// </summary>
        private const int MAX_FQT_ARRAY_SIZE = 128;
        #endregion

        #region Custom event args

        /// <summary>
        /// EventArgs objects for the asynchronous measure focus distance operations.
        /// </summary>
        public class MeasureFocusProgressChangeEventArgs : System.ComponentModel.ProgressChangedEventArgs
        {
            /// <summary>
            /// Status of the focus-quality measurement for the image in this update; zero when that
            /// image was scored successfully.
            /// </summary>
            private int m_nStatus;
            private double m_dCameraFocusDistanceInInches;
            private double m_dFocusQualityScore;
            private uint m_uFSMPositionInCounts;
            /// <summary>
            /// Holds a private 8192-byte copy of the image so that the update is not affected when
            /// the worker reuses its capture buffer for the next position.
            /// </summary>
            public byte[] m_arrImageData = new byte[8192];

            /// <summary>
            /// Built on the worker thread and posted to the caller's context. btImageData must hold
            /// at least 8192 bytes, or Array.Copy throws ArgumentException.
            /// </summary>
            public MeasureFocusProgressChangeEventArgs(int nStatus, double FocusDistanceInInches, double FocusQualityScore, 
                                                       uint uFSMPositionInCounts, byte[] btImageData, 
                                                       int progressPercentage, object userToken) : base(progressPercentage,userToken)
            {
                m_nStatus = nStatus;
                m_dCameraFocusDistanceInInches = FocusDistanceInInches;
                m_dFocusQualityScore = FocusQualityScore;
                // The copy is needed because Post is asynchronous: the handler may run after the
                // worker has already written the next image into the same buffer.
                Array.Copy(btImageData, m_arrImageData, 8192);
                m_uFSMPositionInCounts = uFSMPositionInCounts;
            }

            /// <summary>
            /// Status reported by the focus-quality library for the image in this update.
            /// </summary>
            public int Status
            {
                get{ return m_nStatus;}
            }

            /// <summary>
            /// During the mirror sweep this is the commanded mirror position divided by 1000.
            /// During the gain search it is the best coarse focus in inches.
            /// </summary>
            public double CurrentFocusDistanceInInches
            {
                get { return m_dCameraFocusDistanceInInches; }
            }

            /// <summary>
            /// Holds the image's focus standard deviation during the sweep, or -1 when scoring
            /// failed. During the gain search the worker passes the average space gray level here
            /// instead.
            /// </summary>
            public double FocusQualityScore
            {
                get { return m_dFocusQualityScore; }
            }

            /// <summary>
            /// Mirror position the camera reported for the image. The camera returns it in counts,
            /// not in mils.
            /// </summary>
            public uint FSMPositionInCounts
            {
                get { return m_uFSMPositionInCounts; }
            }

        };//end class MeasureFocusProgressChangeEventArgs

        
        /// <summary>
        /// EventArgs objects for the asynchronous measure focus distance operations.
        /// </summary>
        public class MeasureFocusCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
        {
            /// <summary>
            /// Snapshot of one finished measurement. The getters read these fields directly and
            /// never call RaiseExceptionIfNecessary, so they return values even when Error or
            /// Cancelled is set.
            /// </summary>
            private int     m_nStatus;
            private double  m_dCameraInitialFocusInInches;
            private double m_dCameraFinalFocusInInches;
            private double m_dObjectDistanceToCameraInInches;
            private double m_dQualityOfFit;
            private string m_strStatusMessage;

            /// <summary>
            /// The exception, cancel flag and user state go to AsyncCompletedEventArgs. The
            /// remaining values are stored exactly as the worker passes them.
            /// </summary>
            public MeasureFocusCompletedEventArgs(int nStatus, double InitialFocusDistance, double FinalFocusDistance, double ObjectDistance, double QualityOfFit, string strStatusMessage,
                                                  System.Exception e, bool canceled, object state) : base(e,canceled,state)
            {
                m_nStatus = nStatus;
                m_dCameraInitialFocusInInches = InitialFocusDistance;
                m_dCameraFinalFocusInInches = FinalFocusDistance;
                m_dObjectDistanceToCameraInInches = ObjectDistance;
                m_dQualityOfFit = QualityOfFit;
                m_strStatusMessage = strStatusMessage;
            }
            

            /// <summary>
            /// Measured focus distance in inches: the peak of the fitted curve on success, the
            /// dialog value in simulation, and zero on failure or cancel.
            /// </summary>
            public double ObjectDistanceInInches
            {
                get { return m_dObjectDistanceToCameraInInches; }
            }

            public int Status
            {
                get { return m_nStatus; }
            }

            /// <summary>
            /// On success, the start of the fine-sweep window in inches, for example 13.5 for a
            /// 13500-mil start. It is 45 in simulation and zero on failure.
            /// </summary>
            public double InitialFocusInInches
            {
                get { return m_dCameraInitialFocusInInches; }
            }

            /// <summary>
            /// On success, the end of the fine-sweep window in inches. It is 105 in simulation and
            /// zero on failure.
            /// </summary>
            public double FinalFocusInInches
            {
                get { return m_dCameraFinalFocusInInches; }
            }
            
            /// <summary>
            /// The workers in this class pass 95 on success and in simulation, and zero on failure,
            /// so this is not computed from the fit.
            /// </summary>
            public double QualityOfFit
            {
                get { return m_dQualityOfFit; }
            }

            /// <summary>
            /// Text for the user: the measured distance, or the first error or cancel reason the
            /// worker recorded.
            /// </summary>
            public string StatusMessage
            {
                get{ return m_strStatusMessage;}
            }
        };//end class MeasureFocusCompletedEventArgs


        /// <summary>
        /// Define event handlers for async operations.
        /// </summary>
        public delegate void MeasureFocusCompletedEventHandler(object sender, MeasureFocusCompletedEventArgs arg);
        /// <summary>
        /// Unlike the completed handler, progress handlers receive no sender argument, only the
        /// event args.
        /// </summary>
        public delegate void MeasureFocusProgressChangeEventHandler(MeasureFocusProgressChangeEventArgs arg);

        /// <summary>
        /// Public events.
        /// </summary>
        public event MeasureFocusProgressChangeEventHandler FocusProgressChange;
        /// <summary>
        /// Raised through OnMeasurementCompleted once per started task, on the context captured
        /// when the task was created.
        /// </summary>
        public event MeasureFocusCompletedEventHandler FocusMeasurementCompleted;

        /// <summary>
        /// Signature of the worker so that it can be started with BeginInvoke on a thread-pool
        /// thread.
        /// </summary>
        private delegate void WorkerEventHandler(double dHintObjectSizeInInches, AsyncOperation asyncOp);

        #endregion

        #region Constructors
        /// <summary>
        /// Constructor that takes the camera object.
        /// </summary>
        public CameraFocusDistanceMeasurement(Camera hCamera)
        { 
            // The camera is kept for the life of the instance; every measurement uses it.
            m_hCamera = hCamera; 
            // InitializeDelegates is virtual and is called from the constructor, so an override
            // runs before any derived constructor body has run.
            InitializeDelegates();
        }

        #endregion

        #region Delegate and Event Handler Methods
        /// <summary>
        /// Allocate local delegates to this instance.
        /// </summary>
        protected virtual void InitializeDelegates()
        {
            // ReportProgress and MeasurementCompleted unwrap the object that Post and
            // PostOperationCompleted pass back to them.
            OnProgressReportDelegate = new SendOrPostCallback(ReportProgress);
            OnCompletedDelegate = new SendOrPostCallback(MeasurementCompleted);
        }

        /// <summary>
        /// Notify clients of operation complete.
        /// </summary>
        private void MeasurementCompleted(Object operationState)
        {
            // Cast with "as", so an object of another type arrives at the handlers as null.
            MeasureFocusCompletedEventArgs e = operationState as MeasureFocusCompletedEventArgs;
            OnMeasurementCompleted(e);
        }

        /// <summary>
        /// Invoke by client, results focus measure operation results.
        /// </summary>
        protected void OnMeasurementCompleted(MeasureFocusCompletedEventArgs arg)
        {
            // Without subscribers the result is dropped. The task has already been removed from
            // the dictionary, so the result cannot be retrieved later.
            if( FocusMeasurementCompleted != null )
            {
                FocusMeasurementCompleted(this,arg);// pass it on
            }
        }

        /// <summary>
        /// Notify clients of operation progress.
        /// </summary>
        private void ReportProgress(Object state)
        {
            // Runs on the captured context for every update that the worker posts.
            MeasureFocusProgressChangeEventArgs e = state as MeasureFocusProgressChangeEventArgs;
            OnProgressChanged(e);
        }

        /// <summary>
        /// Invoke by client, results focus measure operation update, data is reference in inspection context.
        /// </summary>
        protected void OnProgressChanged(MeasureFocusProgressChangeEventArgs arg)
        {
            // Handlers run on the context captured by AsyncOperationManager, for example the UI
            // thread in a Windows Forms application.
            if(FocusProgressChange != null)
            {
                FocusProgressChange(arg);// pass it on.
            }
        }
        #endregion

        #region FST Methods
        #region Background Task Completion
        /// <summary>
        /// Utility method report operation completion.
        /// </summary>
        private void CompletionMethod(int nStatus,
                                      double InitialFocusDistance, double FinalFocusDistance, double ObjectDistance, double QualityOfFit, string strStatusMessage,
                                      Exception e,
                                      bool canceled,
                                      AsyncOperation asyncOp)
        {
            // A cancelled task was already removed from the dictionary by CancelAsync. Otherwise
            // it is removed here, which frees its ID for reuse and makes TaskCancelled return true
            // from now on.
            if (!canceled)
            {
                lock (userStateLifetime.SyncRoot)
                {
                    // After this, PostOperationCompleted ends the AsyncOperation, so no further
                    // Post may be made on it; any later Post throws InvalidOperationException.
                    userStateLifetime.Remove(asyncOp.UserSuppliedState);
                }
            }

            // Package the results.
            MeasureFocusCompletedEventArgs e2 = new MeasureFocusCompletedEventArgs(nStatus, InitialFocusDistance, FinalFocusDistance, ObjectDistance, QualityOfFit, strStatusMessage, 
                                                                                   e, canceled, asyncOp.UserSuppliedState);
            // End the task. The asyncOp object is responsible
            // for marshaling the call.
            asyncOp.PostOperationCompleted(OnCompletedDelegate, e2);
        }
        /// <summary>
        /// Utility method determines if client cancels operation in progress.
        /// </summary>
        private bool TaskCancelled(object taskID)
        {
            // True when the ID is absent, either because CancelAsync removed it or because
            // CompletionMethod already finished it. HybridDictionary returns null for a missing
            // key instead of throwing.
            return (userStateLifetime[taskID] == null);
        }

        #endregion

        private double TestFit()
        {
            double dQualityOfFit = 0;

            return dQualityOfFit;
        }

        /// <summary>
        /// Function to find peak using average of 2 points method.
        /// </summary>
        private int TwoPointAverage(double[] XValues, double[] YValues, int nbrOfValidDataPoints, ref double xValueAtPeak)
        {
            // Finds the Y maximum among the first nbrOfValidDataPoints samples, locates where the
            // curve falls below 80% of that peak on each side, and returns a 70/30 weighted blend
            // of the two interpolated X positions. The returned codes are 0 on success, -1 for bad
            // sizes or fewer than three points, -10 when the peak lies on an edge, and -20 when
            // either side never drops below 80%.
            int nStatus = 0;

            // verify input array's are same size.
            if (XValues.GetLength(0) != YValues.GetLength(0) ||
                nbrOfValidDataPoints < 3 ||
                nbrOfValidDataPoints > YValues.GetLength(0))
            {
                // xValueAtPeak is left unchanged on this path. Every later failure path returns
                // the X of the raw maximum instead.
                return -1;
            }


            // first find max value
            int pkIndex = 0;
            // Only a strictly greater value moves the peak, so on equal maxima the first one wins.
            double ymax = YValues[0];
            int k;
            // Scans only the valid samples; entries past nbrOfValidDataPoints are ignored even
            // when the arrays are larger.
            for (k = 1; k < nbrOfValidDataPoints; k++)
            {
                if (YValues[k] > ymax)
                {
                    ymax = YValues[k];
                    pkIndex = k;
                }
            }

            // return it
            xValueAtPeak = XValues[pkIndex];

            // cannot do 2pt average unless we have neighbors
            if (pkIndex < 1 || pkIndex > nbrOfValidDataPoints - 2)
                return -10;

            // calculate 80% peek and find post and pre values
            double stdevpeak = YValues[pkIndex] * 0.8;

            // find 80% on lower side of peak
            int prePeak = -1;
            // Walks left from the peak and stops at index 1, so index 0 is never tested as a
            // crossing. This leaves prePeak + 1 in range for the interpolation.
            for (k = pkIndex - 1; k > 0; k--)
                if (YValues[k] < stdevpeak)
                {
                    prePeak = k;
                    break;
                }
             
            // find 80% on high side of peak
            int postPeak = -1;
            // Stops before the last valid sample, so postPeak + 1 stays inside the valid data.
            for (k = pkIndex + 1; k < nbrOfValidDataPoints - 1; k++)
            {
                if (YValues[k] < stdevpeak)
                {
                    postPeak = k;
                    break;
                }
            }

            // have general idea where prepeak and post peaks are
            if (prePeak == -1 || postPeak == -1)
            {
                // Returned when the data never falls below 80% on one side, which happens for
                // example when the peak is broad or the sweep was too narrow.
                return -20;
            }

            // Logs the crossing indices to the trace listeners for diagnosis.
            Trace.WriteLine("Pre & post peaks: " + prePeak.ToString() + ", " + postPeak.ToString());

            // found a general area just before and just after the peak
            
            // interpolate their real X values too their point at 80% of their peak values
            double pkpre = ((stdevpeak - YValues[prePeak]) * ((XValues[prePeak + 1] - XValues[prePeak]) / (YValues[prePeak + 1] - YValues[prePeak]))) + XValues[prePeak];
            // Each side interpolates linearly between sample k and k + 1. For example, with X = 1,
            // 2, Y = 5, 9 and a threshold of 8, pkpre = (8 - 5) * (1 / 4) + 1 = 1.75.
            double pkpost = ((stdevpeak - YValues[postPeak]) * ((XValues[postPeak + 1] - XValues[postPeak]) / (YValues[postPeak + 1] - YValues[postPeak]))) + XValues[postPeak];


            // dump yValue at this X wavelength using a 70-30 weighting

            xValueAtPeak = 0.7 * pkpre + 0.3 * pkpost;

            // Zero here means that xValueAtPeak holds the weighted estimate rather than the raw
            // maximum.
            return nStatus;
        }

        /// <summary>
        /// Function to find peak using a SSD curve fit.
        /// </summary>
        private int LineFitPeak(double[] XValues, double[] YValues, int nbrOfValidDataPoints, ref double xValueAtPeak)
        {
            // Estimates the peak as the point where two straight lines cross: a four-point
            // least-squares line fitted below the 97% crossing on the rising side and one fitted
            // from the crossing on the falling side. The returned codes are -1 for bad input, -10
            // for too few samples around the peak, -20 when no crossing is found, -40 and -60 when
            // a fit window would run past the data, and -100 when an exception is thrown.
            int nStatus = 0;

            // Each flank line is fitted through this many samples. The neighbour checks and the
            // -40 and -60 range checks are all derived from it.
            int nbrOfPointsToFit = 4;   // seems to be optimal
            
            // verify input array's are same size.
            if (XValues.GetLength(0) != YValues.GetLength(0) ||
                nbrOfValidDataPoints < 3 ||
                nbrOfValidDataPoints > YValues.GetLength(0))
            {
                // On this path xValueAtPeak keeps whatever value the caller passed in.
                return -1;
            }


            // first find max value
            int pkIndex = 0;
            // Finds the raw maximum, and on a tie the first one. Its X is returned whenever a
            // later check fails.
            double ymax = YValues[0];
            int k;
            for (k = 1; k < nbrOfValidDataPoints; k++)
            {
                if (YValues[k] > ymax)
                {
                    ymax = YValues[k];
                    pkIndex = k;
                }
            }
            // return it
            xValueAtPeak = XValues[pkIndex];

            // cannot do fit unless we have enough neighbors
            if (pkIndex < nbrOfPointsToFit || (nbrOfValidDataPoints - pkIndex) < (nbrOfPointsToFit + 1))
                return -10;


            // calculate 97% peek and find post and pre values
            double stdevpeak = YValues[pkIndex] * 0.97;

            // find 97% on lower side of peak
            int prePeak = -1;
            int j;
            // Walks down from the peak to index 1 looking for the first sample below 97% of the
            // peak.
            for (j = pkIndex - 1; j > 0; j--)
                if (YValues[j] < stdevpeak)
                {
                    prePeak = j;
                    break;
                }

            // find 97% on high side of peak
            int postPeak = -1;
            int i;
            // Unlike TwoPointAverage, this search may reach the last valid sample.
            for (i = pkIndex + 1; i < nbrOfValidDataPoints; i++)
            {
                if (YValues[i] < stdevpeak)
                {
                    postPeak = i;
                    break;
                }
            }

            // have general idea where prepeak and post peaks are
            if (prePeak == -1 || postPeak == -1)
            {
                // Returned when one side never drops 3% below the peak.
                return -20;
            }


            // The pre-peak window is samples prePeak - 3 through prePeak, so prePeak must be at
            // least 3.
            if ((prePeak - nbrOfPointsToFit + 1) < 0)
            {
                return -40;
            }

            // The post-peak window is samples postPeak through postPeak + 3, so postPeak + 4 must
            // not exceed the valid count.
            if ((postPeak + nbrOfPointsToFit) >= nbrOfValidDataPoints)
            {
                return -60;
            }
            Trace.WriteLine("Pre & post peaks: " + prePeak.ToString() + ", " + postPeak.ToString());

            // have general idea where prepeak and post peaks are
            // do line fit on nbrOfPointsToFit number of data point on either side of stdevpeak.

            try
            {
                // Running sums for the closed-form least-squares line y = intercept + slope * x
                // over the window.
                double sumy = 0;
                double sumx = 0;
                double sumxy = 0;
                double sumxx = 0;

                // SSD on prepeak data
                for (k = prePeak - nbrOfPointsToFit + 1; k <= prePeak; k++)
                {
                    sumy += YValues[k];
                    sumx += XValues[k];
                    sumxy += (XValues[k] * YValues[k]);
                    sumxx += XValues[k] * XValues[k];
                }

                // The denominator is n*Sxx - Sx*Sx. It is zero only when all four X values are
                // equal.
                double denomenator = (nbrOfPointsToFit * sumxx - sumx * sumx);
                double preIntercept = (sumy * sumxx - sumxy * sumx) / denomenator;
                double preSlope = (nbrOfPointsToFit * sumxy - sumx * sumy) / denomenator;

                // SSD on postpeak data
                sumy = 0;
                sumx = 0;
                sumxy = 0;
                sumxx = 0;

                for (k = postPeak; k < postPeak + nbrOfPointsToFit; k++)
                {
                    sumy += YValues[k];
                    sumx += XValues[k];
                    sumxy += (XValues[k] * YValues[k]);
                    sumxx += XValues[k] * XValues[k];
                }

                denomenator = (nbrOfPointsToFit * sumxx - sumx * sumx);
                // The same formulas fit the falling-side window after the sums are reset.
                double postIntercept = (sumy * sumxx - sumxy * sumx) / denomenator;
                double postSlope = (nbrOfPointsToFit * sumxy - sumx * sumy) / denomenator;

                // The x where the pre-peak and post-peak lines cross.
                double intersect = (postIntercept - preIntercept) / (preSlope - postSlope);

                // For example, a pre line y = 2x and a post line y = 20 - 2x give (20 - 0) / (2 -
                // (-2)) = 5.
                xValueAtPeak = intersect;
            }
            catch
            {
                // On an exception the raw maximum's X is returned with status -100.
                xValueAtPeak = XValues[pkIndex];
                nStatus = -100;
            }

            return nStatus;
        }

        /// <summary>
        /// Function to find peak using a parabolic curve fit.
        /// </summary>
        private int ParabolicFitPeak(double[] XValues, double[] YValues, int nbrOfValidDataPoints, ref double xValueAtPeak)
        {
            // Estimates a sub-sample peak from a fixed seven-sample weighting around the maximum,
            // samples pkIndex-3 through pkIndex+3, and turns the fractional offset into X using
            // the spacing just before the peak. It needs at least seven valid points and three
            // samples on each side of the maximum.
            int nStatus = 0;

            // verify input array's are same size.
            if (XValues.GetLength(0) != YValues.GetLength(0) ||
                nbrOfValidDataPoints < 7 ||
                nbrOfValidDataPoints > YValues.GetLength(0))
            {
                // On this path xValueAtPeak is not written.
                return -1;
            }

            // first find max value
            int pkIndex = 0;
            double ymax = YValues[0];
            int k;
            for (k = 1; k < nbrOfValidDataPoints; k++)
            {
                if (YValues[k] > ymax)
                {
                    ymax = YValues[k];
                    pkIndex = k;
                }
            }

            // The peak needs three samples before it and three after it. Otherwise the raw
            // maximum's X is returned with status -2.
            if (pkIndex < 3 || (nbrOfValidDataPoints - pkIndex) < 4)
            {
                xValueAtPeak = XValues[pkIndex]; // use original peak location, not much data to interpolate
                return -2;
            }

            // take yValue at this X wavelength using a 5-point quadratic least squares estimation
            double kn1 = 980 * (YValues[pkIndex - 3] + YValues[pkIndex + 3]) - 588 * (YValues[pkIndex - 1] + YValues[pkIndex + 1])
                - 784 * YValues[pkIndex];

            // kn1 weights the samples at offsets 0, ±1 and ±3 and acts as the curvature term. k1
            // weights the differences at offsets 1, 2 and 3 and acts as the slope term.
            double k1 = 1764 * (YValues[pkIndex + 3] - YValues[pkIndex - 3])
                + 1176 * (YValues[pkIndex + 2] - YValues[pkIndex - 2])
                + 588 * (YValues[pkIndex + 1] - YValues[pkIndex - 1]);

            // The vertex of the parabola sits at -(k1/2)/kn1 sample steps from the maximum. A
            // negative kn1, meaning a downward curve, keeps the sign of the offset in line with
            // the slope.
            double xPeak = -(k1 / 2) / kn1;
            // Assumes evenly spaced X and takes the step just before the peak.
            double xIncrement = XValues[pkIndex] - XValues[pkIndex - 1];

            xValueAtPeak = XValues[pkIndex] + (xPeak * xIncrement);

            return nStatus;
        }

        /// <summary>
        /// Function to find peak using a parabolic curve fit.
        /// </summary>
        private int ParabolicFitPeakEx(double[] XValues, double[] YValues, int nbrOfValidDataPoints, 
                                       ref double xValueAtPeak, ref int nbrOfPointsUsedInFit)
        {
            // A fallback version of ParabolicFitPeak. It uses the widest symmetric window around
            // the maximum that fits the data (7, 5 or 3 samples, or just the raw point) and
            // reports the window size through nbrOfPointsUsedInFit. Returns -1 for bad sizes or
            // fewer than two points, and -2 when an exception is thrown.
            int nStatus = 0;
            nbrOfPointsUsedInFit = 0;

            try
            {

                // verify input array's are same size.
                if (XValues.GetLength(0) != YValues.GetLength(0) ||
                    nbrOfValidDataPoints < 2 ||
                    nbrOfValidDataPoints > YValues.GetLength(0))
                {
                    // nbrOfPointsUsedInFit has already been reset to zero, so callers see 0 on
                    // this failure.
                    return -1;
                }

                // first find max value
                int pkIndex = 0;
                // First maximum wins on ties. Its index decides which window below is used.
                double ymax = YValues[0];
                int k;
                for (k = 1; k < nbrOfValidDataPoints; k++)
                {
                    if (YValues[k] > ymax)
                    {
                        ymax = YValues[k];
                        pkIndex = k;
                    }
                }

                double kn1, k1;
                k1 = 1;
                kn1 = 1;
                
                // take yValue at this X wavelength using a 5-point quadratic least squares estimation
                if (pkIndex > 2 && (nbrOfValidDataPoints - pkIndex) > 3)
                {
                    // The seven-sample window needs pkIndex of at least 3 and three valid samples
                    // after the peak.
                    kn1 = 980 * (YValues[pkIndex - 3] + YValues[pkIndex + 3]) - 588 * (YValues[pkIndex - 1] + YValues[pkIndex + 1])
                        - 784 * YValues[pkIndex];

                    k1 = 1764 * (YValues[pkIndex + 3] - YValues[pkIndex - 3])
                        + 1176 * (YValues[pkIndex + 2] - YValues[pkIndex - 2])
                        + 588 * (YValues[pkIndex + 1] - YValues[pkIndex - 1]);

                    nbrOfPointsUsedInFit = 7;
                }
                else if (pkIndex > 1 && (nbrOfValidDataPoints - pkIndex) > 2)
                {
                    // The five-sample window is used when the peak is two samples from either end
                    // of the valid data.
                    kn1 = 20 * (YValues[pkIndex - 2] + YValues[pkIndex + 2]) - 10 * (YValues[pkIndex - 1] + YValues[pkIndex + 1])
                        - 20 * YValues[pkIndex];

                    k1 = 28 * (YValues[pkIndex + 2] - YValues[pkIndex - 2])
                        + 14 * (YValues[pkIndex + 1] - YValues[pkIndex - 1]);

                    nbrOfPointsUsedInFit = 5;
                }
                else if (pkIndex > 0 && (nbrOfValidDataPoints - pkIndex) > 1)
                {
                    // Classic three-point parabola. For example, Y = 8, 10, 9 gives kn1 = 8 - 20 +
                    // 9 = -3 and k1 = 1, so the offset is -(0.5)/(-3) = 0.167 steps, or about 67
                    // mils at 400-mil spacing.
                    kn1 = (YValues[pkIndex - 1]) - 2 * (YValues[pkIndex]) + (YValues[pkIndex + 1]);
                    k1 = (YValues[pkIndex + 1]) - (YValues[pkIndex - 1]);

                    nbrOfPointsUsedInFit = 3;
                }
                else
                {
                    // Peak on the first or last valid sample: an offset of zero, so the result is
                    // the raw maximum's X, reported as one point used.
                    kn1 = 1;
                    k1 = 0;
                    nbrOfPointsUsedInFit = 1;
                }

                // This gives a fractional offset in sample steps from pkIndex, which the next two
                // lines turn into X units.
                double xPeak = -(k1 / 2) / kn1;
                // Spacing is taken from the first two X values, so the X data must be evenly
                // spaced. The fine sweep's 400-mil steps meet this.
                double xIncrement = XValues[1] - XValues[0];

                xValueAtPeak = XValues[pkIndex] + (xPeak * xIncrement);
            }
            catch 
            {
                // Any exception, such as an out-of-range index, returns -2 with xValueAtPeak
                // possibly left at an earlier value.
                nStatus = -2;
            }
            return nStatus;
        }

        /// <summary>
        /// Method to asynchronously calculate focus distance.
        /// </summary>
        public virtual void MeasureObjectFocalDistanceAsync(double dHintObjectSizeInInches, object taskID)
        {
            // CreateOperation captures the caller's current SynchronizationContext, so it must be
            // called on the thread that should receive the events.
            AsyncOperation asyncOp = AsyncOperationManager.CreateOperation(taskID);

            // Multiple threads will access the task dictionary,
            // so it must be locked to serialize access.
            lock (userStateLifetime.SyncRoot)
            {
                // A task ID that is still active is rejected under the lock before anything
                // starts. An ID becomes reusable once the task completes or is cancelled.
                if (userStateLifetime.Contains(taskID))
                {
                    throw new ArgumentException(
                        "Task ID parameter must be unique.",
                        "taskID");
                }

                userStateLifetime[taskID] = asyncOp;
            }
            
            // Start the measurement worker
            WorkerEventHandler workerDelegate = new WorkerEventHandler(MeasureObjectFocalDistanceWithGainAdjust);
            // Returns at once; the worker runs on a thread-pool thread and reports only through
            // the posted callbacks.
            workerDelegate.BeginInvoke(dHintObjectSizeInInches, asyncOp, null, null);
        }

        /// <summary>
        /// Method to asynchronously cancel calculation of focus distance in progress.
        /// </summary>
        public void CancelAsync(object taskID)
        {
            // Cancellation only removes the ID. The worker sees it at its next TaskCancelled
            // check, so a capture or wait already in progress finishes first.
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
        /// Finds a coarse best focus and a usable gain. It sweeps eight evenly spaced mirror
        /// positions at a raised fixed gain, retrying with more gain when no image scores. It then
        /// scores two extra images half a step either side of the best one, moves the camera to the
        /// overall best, and searches for a gain that puts the target's space gray near 150. The
        /// best position in mils is returned through bestFocusDistanceInMils. The return value is
        /// 0, or a negative code with strErrorMessage set.
        /// </summary>
        private int CoarseFocusSearch(AsyncOperation asyncOp,
                                      ref FocusMeasurementDataCollection focusDataCollection,
                                      ref string strErrorMessage,
                                      ref uint bestFocusDistanceInMils)
        {
            // nStatus doubles as the loop guard: any nonzero value stops the sweep and is
            // returned.
            int nStatus = 0;
            strErrorMessage = string.Empty;
            MeasureFocusProgressChangeEventArgs e = null;
            bool cancelThisTask = false;
            string strTempErrorMsg = string.Empty;
            try
            {
                // compute size of incremental search step based on workiing range of camera and FQT standards
                // need number of steps in group to be exponent of 2, on the decreasing side of possible steps.
                uint uFarWorkingDistanceInMils = m_hCamera.farWorkingDistanceInInches * 1000 - 100;
                // The working range is shrunk by 100 mils at each end. For example, near 10 and
                // far 40 inches give 10100 to 39900 mils.
                uint uNearWorkingDistanceInMils = m_hCamera.nearWorkingDistanceInInches * 1000 + 100;
                // Seeds the output with the midpoint of the range so that early returns leave a
                // defined value.
                bestFocusDistanceInMils = (uNearWorkingDistanceInMils + uFarWorkingDistanceInMils) / 2 ;
                int nFocusMeasureDataItemIndex = 0;

                // create a packet to house all of the data points collected and the best (peak) focus position
                FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_FOCUS_DISTANCE_DATA FocusDistancePacket;
                // Packet sized to MAX_FQT_ARRAY_SIZE entries. The sweep records each scored
                // position and score in it alongside the local arrays.
                FocusDistancePacket = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_FOCUS_DISTANCE_DATA();
                FocusDistancePacket.StdevDist = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_STDEV_DIST_DATA();
                FocusDistancePacket.StdevDist.nNum = 0;
                FocusDistancePacket.StdevDist.Stdev = new double[MAX_FQT_ARRAY_SIZE];
                FocusDistancePacket.StdevDist.Distance = new int[MAX_FQT_ARRAY_SIZE];
                FocusDistancePacket.FocusedDist = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_FOCUSED_DIST_DATA();

                // Parallel arrays: entry i holds the score and the commanded position in mils of
                // the i-th image that scored successfully. The best-position search below reads
                // them.
                double[] dStdevs = new double[MAX_FQT_ARRAY_SIZE];
                double[] dFocusDistInMils = new double[MAX_FQT_ARRAY_SIZE];

                FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_DATA FQT_PacketStabilized;
                FQT_PacketStabilized = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_DATA();
                // A single 8192-byte image buffer is reused for every capture. The camera's lens
                // and working-range data are copied in for the library's scoring call.
                FQT_PacketStabilized.ImageData.nLen = 8192;
                FQT_PacketStabilized.ImageData.Image = new byte[FQT_PacketStabilized.ImageData.nLen];
                FQT_PacketStabilized.ImageData.PatternNum = 1;
                FQT_PacketStabilized.PatternData = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_PATTERN_DATA[3];
                FQT_PacketStabilized.FocusData = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_FOCUS_DATA[3];
                FQT_PacketStabilized.lensFocalLengthInMM = (int)m_hCamera.cameraLensFocalLengthInMM;
                FQT_PacketStabilized.nearWorkingDistanceInInches = m_hCamera.nearWorkingDistanceInInches;
                FQT_PacketStabilized.cameraDPIAtNearWorkingDistance = m_hCamera.nearDistanceDPI;
                FQT_PacketStabilized.farWorkingDistanceInInches = m_hCamera.farWorkingDistanceInInches;
                FQT_PacketStabilized.cameraDPIAtFarWorkingDistance = m_hCamera.farDistanceDPI; 
                
                // determine size of group
                uint increment = (uFarWorkingDistanceInMils - uNearWorkingDistanceInMils);
                // Example with the 10100 to 39900 range: increment 29800, border 1192, step (29800
                // - 2384) / 7 = 3916 by integer division. Positions run from 11292 to 38704 mils.
                uint borderOffset = Convert.ToUInt32(increment * .04);
                uint nStepsInGroup = 8; // chosen number is going to trigger program limits
                uint fsmIncrement = (increment - (2 * borderOffset)) / (nStepsInGroup - 1);

                // where do we start
                uint startingFSMPosition = (uNearWorkingDistanceInMils + borderOffset);

                uint fsmPosition = 0;
                uint fsmMils = 0;
                uint nCurrentFSMPosition = 0;
                // The default gain of 200 is used only when the current gain cannot be read from
                // the camera.
                uint nUniformVideoGainLevel = 200;

                // crank-up the overall video gain, the FQT function needs good contrast during the coarse search
                // change video gain.. to compensate for video intensity
                Camera.CameraImageDataEventArgs e2 = new Camera.CameraImageDataEventArgs();
                // Half-second wait before reading the camera's current data.
                System.Threading.Thread.Sleep(500);
                if (m_hCamera.GetCameraImageData(e2, true) == 0)
                {
                    // The byte at index 14 of the camera data is taken as the gain and raised 15%,
                    // then kept within 110 to 255. For example, 100 becomes 115, and 80 becomes
                    // 92, which is then raised to 110.
                    nUniformVideoGainLevel = (uint)e2.m_arrCameraImageData[14];

                    nUniformVideoGainLevel = (nUniformVideoGainLevel * 115) / 100; // bump-up 15%
                    if (nUniformVideoGainLevel > 255)
                        nUniformVideoGainLevel = 255;
                    if (nUniformVideoGainLevel < 110)
                        nUniformVideoGainLevel = 110;
                }
                else
                {
                    m_hCamera.Tunnel.MainForm.addWarningMessage("Unable to determine current video gain level, using default.");
                }

                m_hCamera.Tunnel.MainForm.addInfoMessage("Video gain level is: " + nUniformVideoGainLevel.ToString());

                // Fixed gain, so the camera cannot change the gain set above during the sweep.
                m_hCamera.SetCameraVideoGainMode(true); // make sure its's fixed gain for this coarse search

                // Each pass of this loop is a full eight-step sweep at the current gain. It
                // repeats only while no image has scored and no error has occurred.
                do
                {
                    // leave camera in a high gain mode so FQT layer can find E.B. easier
                    m_hCamera.SetCameraVideoGainValue(nUniformVideoGainLevel);

                    // ready to start the series of measurements.
                    for (uint jj = 0; jj < nStepsInGroup && nStatus == 0 && cancelThisTask == false; jj++)
                    {
                        FQT_PacketStabilized.Status = 0;
                        // Step jj is commanded at start + jj * step. Positions are in mils.
                        nCurrentFSMPosition = (startingFSMPosition + (jj * fsmIncrement));
                         //first search camera will not try and adjust gain,do it manually above
                        if (jj == 0) // throw away 1st measurement, sometimes NI crashes otherwise
                        {
                            nStatus = this.GetImageAtFSMPosition(nCurrentFSMPosition, false, ref FQT_PacketStabilized.ImageData.Image,
                                                                                             out fsmPosition, out fsmMils, out strTempErrorMsg);
                        }

                        // Waits for the mirror to settle before taking the image; see
                        // GetImageAtFSMPosition. A failure stops the sweep through the nStatus
                        // guard.
                        nStatus = this.GetImageAtFSMPosition(nCurrentFSMPosition, false, ref FQT_PacketStabilized.ImageData.Image,
                                                                                         out fsmPosition, out fsmMils, out strTempErrorMsg);
                        if (nStatus == 0)
                        {
                            // Find one candidate best focus position in sweep through FSM.
                            FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_MeasureSTD(ref FQT_PacketStabilized);
                            focusDataCollection.addDataItem(FocusMeasurementDataCollection.eFocusMeasureDataType.CoarseFocus,
                                                            nCurrentFSMPosition, fsmPosition, 0, ref FQT_PacketStabilized);
                            
                            // Only images the library scored are added to the arrays. Failed
                            // scores are marked -1 so the progress update shows them as invalid.
                            if (FQT_PacketStabilized.Status == 0)
                            {
                                FocusDistancePacket.StdevDist.Stdev[nFocusMeasureDataItemIndex] = FQT_PacketStabilized.FocusData[0].Stdev;
                        
                                FocusDistancePacket.StdevDist.Distance[nFocusMeasureDataItemIndex] = (int)nCurrentFSMPosition; 

                                dStdevs[nFocusMeasureDataItemIndex] = FQT_PacketStabilized.FocusData[0].Stdev;
                                dFocusDistInMils[nFocusMeasureDataItemIndex] = (double)nCurrentFSMPosition;
                                nFocusMeasureDataItemIndex++;
                                FocusDistancePacket.StdevDist.nNum = nFocusMeasureDataItemIndex;
                            }
                            else
                            {
                                // The -1 marker reaches only the progress update; it is never
                                // stored in dStdevs.
                                FQT_PacketStabilized.FocusData[0].Stdev = -1.0;
                            }
                        }
                        else
                        {
                            strErrorMessage = "Unable to get image data during measure camera coarse focus search." + Environment.NewLine +
                                              strTempErrorMsg;
                            // nStatus is nonzero here, so continue ends the for loop through its
                            // condition and no progress update is posted.
                            continue;
                        }

                        // notify client side of our progress so far...
                        if (asyncOp != null)
                        {
                            // Polled after each step. Cancelling sets -100, which ends both loops
                            // and is returned with the cancel message.
                            cancelThisTask = TaskCancelled(asyncOp.UserSuppliedState);
                            if (!cancelThisTask)
                            {
                                // Integer progress over eight steps: 0, 12, 25, 37, 50, 62, 75,
                                // 87.
                                int prog = Convert.ToInt32(jj * 100 / nStepsInGroup);
                                e = new MeasureFocusProgressChangeEventArgs(FQT_PacketStabilized.Status,
                                                                            ((double)nCurrentFSMPosition) / 1000.0,
                                                                            FQT_PacketStabilized.FocusData[0].Stdev,
                                                                            fsmPosition, 
                                                                            FQT_PacketStabilized.ImageData.Image,
                                                                            prog, 
                                                                            asyncOp.UserSuppliedState);
                                asyncOp.Post(OnProgressReportDelegate, e);
                            }
                            else
                            {
                                strErrorMessage = string.Format("Camera focus distance measure cancelled by user.");
                                nStatus = -100;
                            }

                        }// end if asyncOp != null

                    }

                    // specific errors were generated previously in the GetImageAtFSMPosition() calls, just return the NI error code.
                    if (nStatus != 0)
                    {
                        // A more specific message set earlier, such as a capture timeout or a
                        // cancel, is kept.
                        if (string.IsNullOrEmpty(strErrorMessage))
                            strErrorMessage = "Unable to locate coarse best focus.";
                 
                        return nStatus;
                    }

                    // The gain rises 30% per retry pass, for example 110, 143, 185, 240, then 255.
                    // A pass that fails already at 255 returns -110.
                    if (nFocusMeasureDataItemIndex == 0 ) // didn't find any good pattern images in that pass.
                    {
                        if (nUniformVideoGainLevel < 255) // try again?
                        {
                            nUniformVideoGainLevel = (nUniformVideoGainLevel * 130) / 100; // bump-up 30%
                            if (nUniformVideoGainLevel > 255)
                                nUniformVideoGainLevel = 255;
                            m_hCamera.Tunnel.MainForm.addInfoMessage("Retry coarse search at video gain level of: " + nUniformVideoGainLevel.ToString());
                        }
                        else // nothing more we can do..
                        {
                            // none of the stabilized values were valid in this group of images
                            strErrorMessage = string.Format("Unable to locate bar-space target during coarse search.");
                            nStatus = -110;
                            return nStatus;
                        }
                    }

                }while (nFocusMeasureDataItemIndex == 0 && nStatus == 0); // end if on nFocusMeasureDataItemIndex...

                // if we found at least one good candidate pattern...
                // now let's look at the results we collected to see what's the candidate best focus position
                if (nFocusMeasureDataItemIndex == 0)
                {
                    strErrorMessage = "Unable to determine coarse focus quality of bar-space target.";
                    return -10;
                }

                // Picks the highest score and its position; on a tie the earlier sample wins.
                uint baseIndex = 0;
                double max = dStdevs[0];
                for (uint kk = 1; kk < nFocusMeasureDataItemIndex; kk++)
                {
                    if (dStdevs[kk] > max)
                    {
                        baseIndex = kk;
                        max = dStdevs[kk];
                    }
                }

                // calculate positions of two pre and post candidate images taken at uneven intervals from the peak
                uint prePosition= Convert.ToUInt32(dFocusDistInMils[baseIndex] - (fsmIncrement >> 1));
                // Half a step either side of the best sample, for example 1958 mils for a 3916-mil
                // step. Both are then kept within the shrunk working range.
                uint postPosition = Convert.ToUInt32(dFocusDistInMils[baseIndex] + (fsmIncrement >> 1));

                if (prePosition < uNearWorkingDistanceInMils)
                {
                    prePosition = uNearWorkingDistanceInMils;
                }

                if (postPosition > uFarWorkingDistanceInMils)
                {
                    postPosition = uFarWorkingDistanceInMils;
                }

                // get more data
                nStatus = this.GetImageAtFSMPosition(prePosition, false, ref FQT_PacketStabilized.ImageData.Image,
                                                                         out fsmPosition, out fsmMils, out strTempErrorMsg);
                // The extra samples are appended to the same arrays, so the maximum found again
                // below may move to one of them.
                if (nStatus == 0)
                {
                    // Find one candidate best focus position in sweep through FSM.
                    FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_MeasureSTD(ref FQT_PacketStabilized);
                    focusDataCollection.addDataItem(FocusMeasurementDataCollection.eFocusMeasureDataType.CoarseFocus, prePosition, fsmPosition, 0, ref FQT_PacketStabilized);

                    // A failed score leaves only a message. nStatus stays zero and the search goes
                    // on with the existing samples.
                    if (FQT_PacketStabilized.Status == 0)
                    {
                        // push onto end of existing historgram which will update best candidate position
                        dStdevs[nFocusMeasureDataItemIndex] = FQT_PacketStabilized.FocusData[0].Stdev;
                        dFocusDistInMils[nFocusMeasureDataItemIndex] = (double)prePosition;
                        nFocusMeasureDataItemIndex++;
                    }
                    else
                    {
                        // This message stays set even on success, unless a later step replaces it.
                        strErrorMessage = "Unable to get pre-peak image data." + Environment.NewLine + strTempErrorMsg;
                    }
                }

                if (nStatus == 0)
                {
                    // take another
                    nStatus = this.GetImageAtFSMPosition(postPosition, false, ref FQT_PacketStabilized.ImageData.Image,
                                                                             out fsmPosition, out fsmMils, out strTempErrorMsg);
                    if (nStatus == 0)
                    {
                        // Find one candidate best focus position in sweep through FSM.
                        FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_MeasureSTD(ref FQT_PacketStabilized);
                        focusDataCollection.addDataItem(FocusMeasurementDataCollection.eFocusMeasureDataType.CoarseFocus, postPosition, fsmPosition, 0, ref FQT_PacketStabilized);

                        if (FQT_PacketStabilized.Status == 0)
                        {
                            // push onto end of existing historgram which will update best candidate position
                            dStdevs[nFocusMeasureDataItemIndex] = FQT_PacketStabilized.FocusData[0].Stdev;
                            dFocusDistInMils[nFocusMeasureDataItemIndex] = (double)postPosition;
                            nFocusMeasureDataItemIndex++;
                        }
                        else
                        {
                            strErrorMessage = "Unable to get post-peak image data." + Environment.NewLine + strTempErrorMsg;
                        }
                    }
                }//end if (nStatus == 0)...


                // Only capture failures reach this return; failed scores of the two extra images
                // do not.
                if (nStatus != 0)
                {
                    if (string.IsNullOrEmpty(strErrorMessage))
                        strErrorMessage = "Unable to locate coarse best focus.";

                    return nStatus;
                }

                // select the best one
                baseIndex = 0;
                // Re-runs the maximum search over all the sweep samples plus the up to two extra
                // ones.
                max = dStdevs[0];
                for (uint kk = 1; kk < nFocusMeasureDataItemIndex; kk++)
                {
                    if (dStdevs[kk] > max)
                    {
                        baseIndex = kk;
                        max = dStdevs[kk];
                    }
                }

                // now calculate the best focus position.
                double bestCoarseFocus = (dFocusDistInMils[baseIndex] / 1000.0);
                // Also written back through the ref parameter. The worker rounds it to the nearest
                // 100 mils before the fine sweep.
                bestFocusDistanceInMils = Convert.ToUInt32(dFocusDistInMils[baseIndex]);

                focusDataCollection.BestCoarseFocusInInches = bestCoarseFocus;
                Trace.WriteLine("FQT best focus distance: " + bestCoarseFocus.ToString() + " inches.");

                // set camera to the candidate best focus position.
                nStatus = m_hCamera.SetAndReportCameraFocusDistance(bestCoarseFocus, true, ref fsmPosition, out strTempErrorMsg);
                // The status of moving to the best focus is overwritten by the gain search below
                // and is never checked.
                m_hCamera.SetCameraVideoGainMode(true);

                // next, find the video gain level for the camera, gain = 110 to 255.  try to aim for
                // a white intensity level of 150 in target image (i.e. mid-range code-word gray)

                // start with half dark
                uint nSeekGainLevel = 160;
                // Gain search over roughly 20 to 255, starting at 160 with step 32. dir records
                // whether the last image was too dark; init marks the first scored adjustment,
                // when the step size is not halved.
                uint nStep = 32;
                int avgIntensity = 0;
                bool stopProcessing = false;
                bool dir = false;
                bool init = true;
                bool foundDesiredIntensity = false;
                int nTries = 0;
                // Zoom off and fixed gain, so each image reflects only the gain being tried.
                m_hCamera.SetCameraDigitalZoomMode(false);
                m_hCamera.SetCameraVideoGainMode(true);
                // Ends on reaching the target, on a step that can no longer be halved, at a gain
                // limit, after 16 tries, on cancel, or when a capture fails.
                while (stopProcessing  == false && cancelThisTask == false)
                {
                    // make local adjustment last, after any previous global camera adjustments
                    if (nSeekGainLevel > 255)
                        nSeekGainLevel = 255;
                    // The gain is clamped at the top of each iteration, because the increase path
                    // below can leave it above 255.
                    if (nSeekGainLevel < 20)
                        nSeekGainLevel = 20; // 255 - 235 = 20 (gain)

                    m_hCamera.SetCameraVideoGainValue(nSeekGainLevel);
                    // Half-second wait after each gain change before the image is read.
                    System.Threading.Thread.Sleep(500);

                    // get the image it's a "live" image from the camera
                    if (m_hCamera.GetCameraImageData(e2, true) != 0)
                    {
                        // The message box is shown from the worker thread, and the loop ends with
                        // -10.
                        AV6010Install.AV6010_ErrorMessageBox("ERROR: Unable to acquire an image during seek video gain level.");
                        stopProcessing = true;
                        nStatus = -10;
                        break;
                    }

                    // Copies 8192 bytes of the live image into the packet buffer for scoring.
                    Array.Copy(e2.m_arrCameraImageData, FQT_PacketStabilized.ImageData.Image, FQT_PacketStabilized.ImageData.nLen);
                    FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_MeasureSTD(ref FQT_PacketStabilized);
                    focusDataCollection.addDataItem(FocusMeasurementDataCollection.eFocusMeasureDataType.Intensity, 0, 0, nSeekGainLevel, ref FQT_PacketStabilized);

                    if (FQT_PacketStabilized.Status == 0)
                    {
                        // Average gray level of the spaces in the first pattern the library
                        // reported. An image that fails to score leaves the gain unchanged for the
                        // next try.
                        avgIntensity = FQT_PacketStabilized.PatternData[0].SpaceAvgGray;

                        // Accepts 140 to 160 inclusive.
                        if (Math.Abs(avgIntensity - 150) <= 10)
                        {
                            // close enough
                            stopProcessing = true;
                            foundDesiredIntensity = true;
                        }
                        else
                        {
                            // A space gray above 150 means the image is too bright, so the gain is
                            // lowered here.
                            if (avgIntensity > 150) // too bright: need less gain
                            {
                                // if changed direction and not done yet, cut-down step size
                                if ((dir == true) && (init == false))
                                {
                                    // A step that can no longer be halved ends the search once the
                                    // direction reverses.
                                    if (nStep <= 1)
                                    {
                                        stopProcessing = true;
                                    }
                                    // Halving happens only when the direction reverses after the
                                    // first adjustment, as in a binary search.
                                    nStep = (nStep >> 1);
                                }

                                // Already at the lower limit while still too bright: this is the
                                // last try.
                                if (nSeekGainLevel <= 20)
                                {
                                    stopProcessing = true;
                                }
                                
                                // The step is cut so the unsigned gain never goes below 20.
                                nSeekGainLevel -= Math.Min(nStep, nSeekGainLevel - 20);
                            }
                            else
                            {
                                // if changed direction and not done yet, cut-down step size
                                if ((dir == false) && (init == false))
                                {
                                    // Same step-size rule for the too-dark direction.
                                    if (nStep <= 1)
                                    {
                                        stopProcessing = true;
                                    }
                                    nStep = (nStep >> 1);
                                }

                                // Already at the upper limit while still too dark: this is the
                                // last try.
                                if (nSeekGainLevel >= 255)
                                {
                                    stopProcessing = true;
                                }
                                // Example: 160 with gray 120 goes to 192 (dir true). Gray 175 then
                                // halves the step and gives 176. Gray 145 stops the search.
                                nSeekGainLevel += nStep;
                            }

                            // Recorded after the step, so the next iteration can detect a
                            // reversal.
                            dir = (avgIntensity < 150) ? true : false;
                            init = false;
                        }
                    }

                    if (asyncOp != null)
                    {
                        cancelThisTask = TaskCancelled(asyncOp.UserSuppliedState);
                        if (!cancelThisTask)
                        {
                            // Treats ten tries as 100%. The value is capped, since up to sixteen
                            // tries run.
                            int prog1 = Convert.ToInt32( (nTries * 100 ) / 10 );
                            if (prog1 > 100) 
                                prog1 = 100;
                            e = new MeasureFocusProgressChangeEventArgs(FQT_PacketStabilized.Status,
                                                                        bestCoarseFocus,
                                                                        avgIntensity,
                                                                        fsmPosition, 
                                                                        FQT_PacketStabilized.ImageData.Image,
                                                                        prog1, 
                                                                        asyncOp.UserSuppliedState);
                            asyncOp.Post(OnProgressReportDelegate, e);
                        }
                        else
                        {
                            strErrorMessage = string.Format("Camera focus distance measure cancelled by user during video gain adjust.");
                            nStatus = -200;
                        }
                    }

                    // Counted after the progress post, so the first update reports 0%.
                    nTries++;
                    // The check is nTries greater than 15, so at most sixteen images are tried
                    // before -300.
                    if (nTries > 15)
                    {
                        strErrorMessage = string.Format("Unable to determine a camera gain level that yields the required video intensity.");
                        nStatus = -300;
                        stopProcessing = true;
                    }


                }//end while (stopProcessing  == false)

                // Records the last gain tried, whether or not the target was reached.
                focusDataCollection.VideoGainSetpoint = nSeekGainLevel;

                if (!foundDesiredIntensity)
                {
                    // A readable image brighter than 100 adds only a warning and keeps nStatus,
                    // which is -300 or -200 if a limit or cancel ended the search. Otherwise
                    // nStatus is set to -20 and any earlier message is kept.
                    if (FQT_PacketStabilized.Status == 0 && avgIntensity > 100)
                    {
                        m_hCamera.Tunnel.MainForm.addWarningMessage(m_hCamera.ComponentName + " unable to reach target intensity.");
                    }
                    else
                    {
                        if (string.IsNullOrEmpty(strErrorMessage))
                            strErrorMessage = "Unable to adjust video gain to achieve required white level in target.";

                        nStatus = -20;
                    }
                }
                
            }//end try
            catch
            {
                // Rethrows unchanged, so the worker's catch blocks handle any exception from here.
                throw;          
            }

            return nStatus;
        }
        /// <summary>
        /// Thread-pool worker for one measurement task. In simulation it takes the distance from a
        /// dialog. Otherwise pass 1 calls CoarseFocusSearch, and pass 2 sweeps 400-mil steps within
        /// 10000 mils of the rounded coarse peak, fits a fourth-order polynomial to the scores and
        /// finds its peak with ParabolicFitPeakEx. It saves the collected data, restores the camera
        /// modes and posts exactly one completion when asyncOp is not null.
        /// </summary>
        private void MeasureObjectFocalDistanceWithGainAdjust(double dHintObjectSizeInInches, AsyncOperation asyncOp)
        {
            // The simulation path asks the user for a distance and reports fixed window values of
            // 45 and 105 with quality 95.
            if (AV6010Install.IsDesktopSimulationMode())
            {
                Exception e1 = new Exception();
                int nStatus = 0;

                double focusPositionInch = 0;
                string strErrorMessage = null;

                DeskTopSimulationForm deskTopSimulationForm = new DeskTopSimulationForm(DeskTopSimulationForm.eFormType.CAMERA_FOCUS, m_hCamera.ComponentName);
                if (deskTopSimulationForm.ShowDialog() == DialogResult.Cancel)
                {
                    strErrorMessage = string.Format("Simulation: Failed to determine camera focus distance.");
                    nStatus = -10;
                }
                else
                {
                    focusPositionInch = deskTopSimulationForm.CameraFocusDistanceInInches;
                    strErrorMessage = string.Format("Simulation: Measured camera focus distance is {0} inches.", focusPositionInch.ToString("0.000"));
                }

                // Cancel in the dialog reports -10 with a zero distance; otherwise the entered
                // value is reported.
                CompletionMethod(nStatus,
                                    45,
                                    105,
                                    focusPositionInch,
                                    95,
                                    strErrorMessage,
                                    e1,
                                    TaskCancelled(asyncOp.UserSuppliedState),
                                    asyncOp);

                return;
            }// end Desktop simulation code

            
            MeasureFocusProgressChangeEventArgs e = null;
            Exception e2 = null;

            // Picks up a cancel made before the worker started, which stops the fine sweep.
            bool cancelThisTask = (asyncOp != null && TaskCancelled(asyncOp.UserSuppliedState));
            int nStatus2 = 0;
            string strMsg2 = String.Empty;
            string strTempErrorMsg = String.Empty;

            // Collects every scored image from both passes and the gain search. It also holds the
            // results that are later written to a file.
            FocusMeasurementDataCollection focusDataCollection = new FocusMeasurementDataCollection(20);

            // Start measureing the focus distance.
            try
            {
                // Allocate our tracking objects.
                int nFocusMeasureDataItemIndex = 0;

                FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_FOCUS_DISTANCE_DATA FocusDistancePacket;
                FocusDistancePacket = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_FOCUS_DISTANCE_DATA();
                FocusDistancePacket.StdevDist = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_STDEV_DIST_DATA();
                FocusDistancePacket.StdevDist.nNum = 0;
                FocusDistancePacket.StdevDist.Stdev = new double[MAX_FQT_ARRAY_SIZE];
                FocusDistancePacket.StdevDist.Distance = new int[MAX_FQT_ARRAY_SIZE];
                FocusDistancePacket.FocusedDist = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_FOCUSED_DIST_DATA();

                double[] dStdevs = new double[MAX_FQT_ARRAY_SIZE];
                double[] dFocusDistInMils = new double[MAX_FQT_ARRAY_SIZE];

                FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_DATA FQT_PacketStabilized;
                FQT_PacketStabilized = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_DATA();
                FQT_PacketStabilized.ImageData.nLen = 8192;
                FQT_PacketStabilized.ImageData.Image = new byte[FQT_PacketStabilized.ImageData.nLen];
                FQT_PacketStabilized.ImageData.PatternNum = 1;
                FQT_PacketStabilized.PatternData = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_PATTERN_DATA[3];
                FQT_PacketStabilized.FocusData = new FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_FOCUS_DATA[3];
                FQT_PacketStabilized.lensFocalLengthInMM = (int)m_hCamera.cameraLensFocalLengthInMM;
                FQT_PacketStabilized.nearWorkingDistanceInInches = m_hCamera.nearWorkingDistanceInInches;
                FQT_PacketStabilized.cameraDPIAtNearWorkingDistance = m_hCamera.nearDistanceDPI;
                FQT_PacketStabilized.farWorkingDistanceInInches = m_hCamera.farWorkingDistanceInInches;
                FQT_PacketStabilized.cameraDPIAtFarWorkingDistance = m_hCamera.farDistanceDPI; 

                // compute size of incremental search step based on workiing range of camera and FQT standards
                // need number of steps in group to be exponent of 2, on the decreasing side of possible steps.
                uint uFarWorkingDistanceInMils = m_hCamera.farWorkingDistanceInInches * 1000 - 100;
                // The same shrunk range as the coarse search. It bounds the fine-sweep window.
                uint uNearWorkingDistanceInMils = m_hCamera.nearWorkingDistanceInInches * 1000 + 100;

                // The window starts as the full range; pass 2 narrows it around the coarse peak.
                uint uStartWorkingDistanceInMils = uNearWorkingDistanceInMils;
                uint uFinishWorkingDistanceInMils = uFarWorkingDistanceInMils;

                // disable zoom during searches
                m_hCamera.SetCameraDigitalZoomMode(false);
                // fix focus mode, required for good results
                m_hCamera.OperateCameraInFixedFocusMode(true);

                // force LVIT to far working distance mode, to allow fuser to find the target
                m_hCamera.SetCameraFarWorkingDistance(m_hCamera.farWorkingDistanceInInches * 1000 );

                // nSeekPass selects the stage: 1 runs the coarse search and 2 runs the fine sweep
                // with the fit. The loop ends after pass 2 or on the first nonzero status.
                int nSeekPass = 1; 
                uint desiredSpacing = 400; // standard algotithm for refocus is to find 
                double dDistanceInInches = 0;
                // The midpoint is a seed only; CoarseFocusSearch overwrites it through the ref
                // parameter.
                uint uFoundFocusPeakPosition = (uStartWorkingDistanceInMils + uFinishWorkingDistanceInMils) / 2;

                // find the distance... assuming the camera has already reached its optimal focusets.
                do
                {
                    // A nonzero coarse status still advances the pass, but the do-while condition
                    // then ends the loop before pass 2.
                    if (nSeekPass == 1)
                    {
                        // perform an initial coarse stepping search
                        nStatus2 = this.CoarseFocusSearch(asyncOp, ref focusDataCollection, ref strMsg2, ref uFoundFocusPeakPosition);

                        // force coarse search restuls to nearest hundredth mil
                        uFoundFocusPeakPosition = (uint)((Math.Round( (double)uFoundFocusPeakPosition / 100.0) ) * 100);
                        // Rounds to the nearest 100 mils, for example 23456 becomes 23500.
                        nSeekPass++;
                    }
                    else if (nSeekPass == 2)
                    {
                        // Samples every 400 mils. With a 20000-mil window that is at most 51
                        // samples, well under MAX_FQT_ARRAY_SIZE.
                        desiredSpacing = 400;

                        // find a subrange centered on peak found in coarse search
                        if (uFoundFocusPeakPosition < 10000)
                            uStartWorkingDistanceInMils = uNearWorkingDistanceInMils;
                        else
                        { 
                            // The check below 10000 prevents unsigned wrap-around when 10000 is
                            // subtracted. For example, a peak at 23500 gives a start of 13500,
                            // raised to the near limit if needed.
                            uStartWorkingDistanceInMils = uFoundFocusPeakPosition - 10000;
                            if (uStartWorkingDistanceInMils < uNearWorkingDistanceInMils)
                                uStartWorkingDistanceInMils = uNearWorkingDistanceInMils;
                        }

                        // For example, 23500 + 10000 = 33500, lowered to the far limit if it goes
                        // beyond it.
                        uFinishWorkingDistanceInMils = uFoundFocusPeakPosition + 10000;
                        if (uFinishWorkingDistanceInMils > uFarWorkingDistanceInMils)
                            uFinishWorkingDistanceInMils = uFarWorkingDistanceInMils;

                        // now start taking series of measurements
                        nFocusMeasureDataItemIndex = 0;
                        FocusDistancePacket.StdevDist.nNum = 0;
                        // Stops on cancel, at the end of the window, on a capture failure, or when
                        // the arrays are full.
                        for (uint curPosition = uStartWorkingDistanceInMils; cancelThisTask == false && curPosition <= uFinishWorkingDistanceInMils && nStatus2 == 0 && nFocusMeasureDataItemIndex < MAX_FQT_ARRAY_SIZE; curPosition += desiredSpacing)
                        {
                            uint fsmPosition = 0;
                            uint fsmMils = 0;

                            // Clears the status so the progress update does not report a stale
                            // value from the previous position.
                            FQT_PacketStabilized.Status = 0;
                            // ignore camera returned fsm position, too costly to wait for settling
                            nStatus2 = this.GetImageAtFSMPosition(curPosition, false, ref FQT_PacketStabilized.ImageData.Image,
                                                                                      out fsmPosition, out fsmMils, out strTempErrorMsg);

                            if (nStatus2 != 0)
                            {
                                strMsg2 = "Unable to get image data during measure camera focus distance." + Environment.NewLine +
                                          strTempErrorMsg;
                                // nStatus2 is nonzero here, so continue skips the progress update
                                // and the loop condition ends the sweep.
                                continue;
                            }
                            else
                            {
                                // Find one candidate best focus position in sweep through FSM.
                                FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_MeasureSTD(ref FQT_PacketStabilized);
                                focusDataCollection.addDataItem(FocusMeasurementDataCollection.eFocusMeasureDataType.FineFocus,
                                                                curPosition, fsmPosition, 0, ref FQT_PacketStabilized);
                            
                                if (FQT_PacketStabilized.Status == 0)
                                {
                                    FocusDistancePacket.StdevDist.Stdev[nFocusMeasureDataItemIndex] = FQT_PacketStabilized.FocusData[0].Stdev;
                                    // The packet stores the position the camera reported, in
                                    // counts, while the fit arrays below store the commanded
                                    // position in mils.
                                    FocusDistancePacket.StdevDist.Distance[nFocusMeasureDataItemIndex] = (int)fsmPosition; 

                                    dStdevs[nFocusMeasureDataItemIndex] = FocusDistancePacket.StdevDist.Stdev[nFocusMeasureDataItemIndex];
                                    dFocusDistInMils[nFocusMeasureDataItemIndex] = (double)curPosition;
                                    nFocusMeasureDataItemIndex++;
                                    FocusDistancePacket.StdevDist.nNum = nFocusMeasureDataItemIndex;
                                }
                                else 
                                {
                                    FQT_PacketStabilized.FocusData[0].Stdev = -1.0;
                                }

                            } // end if nStatus == 0

                            // notify client side of our progress so far...
                            if (asyncOp != null)
                            {
                                cancelThisTask = TaskCancelled(asyncOp.UserSuppliedState);
                                if (!cancelThisTask)
                                {
                                    // Percentage through the window. For example, 17500 in a 13500
                                    // to 33500 window gives 4000 * 100 / 20000 = 20.
                                    int prog = Convert.ToInt32((curPosition - uStartWorkingDistanceInMils) * 100 / (uFinishWorkingDistanceInMils - uStartWorkingDistanceInMils));
                                    e = new MeasureFocusProgressChangeEventArgs(FQT_PacketStabilized.Status,
                                                                                (double)curPosition / 1000.0,
                                                                                FQT_PacketStabilized.FocusData[0].Stdev,
                                                                                fsmPosition,
                                                                                FQT_PacketStabilized.ImageData.Image,
                                                                                prog,
                                                                                asyncOp.UserSuppliedState);

                                    asyncOp.Post(OnProgressReportDelegate, e);
                                }
                                else
                                {
                                    strMsg2 = string.Format("Camera focus distance measure cancelled by user.");
                                    nStatus2 = -100;
                                }

                            }//end if asyncOp != null
                            
                            // Keeps the packet count equal to the number of scored samples after
                            // every step.
                            FocusDistancePacket.StdevDist.nNum = nFocusMeasureDataItemIndex;
                        }// for (float curPosition...

                        // Skipped on a capture failure or cancel, which leaves the distance at
                        // zero.
                        if (nStatus2 == 0 && cancelThisTask == false)
                        {
                            // Fit the points to a polynomial curve
                            double[] dTermArray = new double[5];//not using 5 order coefficient
                            clsPolynomialFit clsPolynomialFit = new clsPolynomialFit();
                            clsPolynomialFit.Order = 4;
                            // Fits the stored commanded positions and scores, limited to the first
                            // nFocusMeasureDataItemIndex entries.
                            clsPolynomialFit.addDataArray(ref dFocusDistInMils, ref dStdevs, nFocusMeasureDataItemIndex);

                            dTermArray[0] = clsPolynomialFit.polyCoeff(0);
                            dTermArray[1] = clsPolynomialFit.polyCoeff(1);
                            dTermArray[2] = clsPolynomialFit.polyCoeff(2);
                            dTermArray[3] = clsPolynomialFit.polyCoeff(3);
                            dTermArray[4] = clsPolynomialFit.polyCoeff(4);// may be zero

                            double[] row = new double[MAX_FQT_ARRAY_SIZE];

                            // create the new predicted output based on the terms
                            for (int j=0; j<nFocusMeasureDataItemIndex; j++) 
                            {
                                // Horner evaluation of c0 + c1*x + c2*x^2 + c3*x^3 + c4*x^4 at
                                // each sampled position. This gives a smoothed score curve for
                                // peak finding.
                                row[j] = (((dTermArray[4] * dFocusDistInMils[j] + dTermArray[3]) * dFocusDistInMils[j] + dTermArray[2]) * dFocusDistInMils[j] + dTermArray[1]) * dFocusDistInMils[j] + dTermArray[0];
                            }

                            // Stores the coefficients with the collected data so they are written
                            // to the data file.
                            focusDataCollection.RecordPolynomialCoefficients(ref dTermArray);
                            
                            // find the min/max along the fit curve
                            // Finally, find the maximum using standard peak finding using nearest point and one neighbor each way
                            int nPointsUsedInFit = 0;
                            double maxInMils = 0.0;
                            // Runs on the smoothed values. The spacing ParabolicFitPeakEx takes
                            // from the first two X values is the 400-mil sweep step.
                            int peakStatus = ParabolicFitPeakEx(dFocusDistInMils, row, nFocusMeasureDataItemIndex, ref maxInMils, ref nPointsUsedInFit);
                            if (peakStatus == 0)
                            {
                                dDistanceInInches = (maxInMils / 1000.0);
                                strMsg2 = string.Format("Measured camera focus distance is {0} inches.", dDistanceInInches.ToString("0.000"));

                                // A window of fewer than five samples means the peak was within
                                // two samples of an end of the sweep, so a warning is added.
                                if (nPointsUsedInFit < 5)
                                {
                                   string strDebugMess = string.Format("{0} camera fit focus data using {1} points.  Camera may be operating near the limits of its focus range.", 
                                                                        m_hCamera.ComponentName, nPointsUsedInFit);

                                   m_hCamera.Tunnel.MainForm.addWarningMessage(strDebugMess);
                                }
                            }
                            else
                            {
                                if (nSeekPass == 1)
                                    strMsg2 = "Failed to determine coarse camera focus distance on first pass. Status = " + peakStatus.ToString();
                                else
                                    strMsg2 = "Failed to determine final camera focus distance on second pass. Status = " + peakStatus.ToString();

                                // A failed peak search sets -20, which ends the loop and leads to
                                // a completion with zero values.
                                nStatus2 = -20;
                            }

                        }
                        nSeekPass++;
                    }
                }while (nSeekPass <= 2 && nStatus2 == 0); 

                // Zero unless pass 2 found a peak.
                focusDataCollection.FinalFocusInInches = dDistanceInInches;

                // save the data item index collection to file.
                string filename = m_hCamera.ComponentName + "_" + (dHintObjectSizeInInches * 1000.0).ToString() + "_" + m_hCamera.FocusTargetPosition;
                // The file name joins the component name, the hint size times 1000 (for example
                // 0.5 becomes 500) and the target position. The hint size is used nowhere else in
                // this method.
                focusDataCollection.saveDataItemsToFile(filename, m_hCamera.Tunnel.LocalDataFileDirectoryPath);

                // force camera back into laser mode
                m_hCamera.OperateCameraInFixedFocusMode(m_hCamera.IsBottomMountedCamera());
                // reenable zoom and gain on the fly.. controls are located in the camera settings dialog too
                m_hCamera.SetCameraDigitalZoomMode(m_hCamera.IsCameraDigitalZoomEnabled());

                // The camera restore above runs only when no exception was thrown; an exception
                // jumps straight to the catch blocks.
                if (asyncOp != null)
                {
                    // On success the window bounds are reported in inches, together with the
                    // measured distance and a quality of 95. Otherwise zeros and the recorded
                    // message are sent.
                    if(nStatus2==0 && cancelThisTask == false )
                    {
                        CompletionMethod(nStatus2,
                                         uStartWorkingDistanceInMils / 1000.0,
                                         uFinishWorkingDistanceInMils / 1000.0,
                                         dDistanceInInches,
                                         95,
                                         strMsg2,
                                         e2,
                                         TaskCancelled(asyncOp.UserSuppliedState),
                                         asyncOp);
                    }
                    else
                    {
                        // means the operation was cancelled by the user pressing the cancel button
                        CompletionMethod(nStatus2,
                                         0,
                                         0, 
                                         0,
                                         0,
                                         strMsg2,
                                         e2,
                                         TaskCancelled(asyncOp.UserSuppliedState),
                                         asyncOp);
                    }

                }
            }
            catch (System.DllNotFoundException DLLNotFoundExpect)
            {
                // A missing focus-quality library still ends the task with -10, so the caller's
                // completion handler runs.
                if (asyncOp != null)
                {
                    string strMsg = "Caught missing DLL exception: " + DLLNotFoundExpect.ToString();
                    CompletionMethod(-10,
                                     0, 0, 0, 0, strMsg,
                                     e2,
                                     TaskCancelled(asyncOp.UserSuppliedState),
                                     asyncOp);
                }

                string strLogMessage = "'FocusQualityTool.dll' DLL not found or one of its required components is missing." + Environment.NewLine;
                strLogMessage += "Check that DLL file exist.  If so, then check that VS2005 Service Pack 1 re-distributables are installed." + Environment.NewLine;
                strLogMessage += "Exception: " + DLLNotFoundExpect.ToString();

                // The message box is shown on the worker thread after the completion has been
                // posted.
                AV6010Install.AV6010_ErrorMessageBox(strLogMessage);
            }
            catch (Exception ex)
            {
                // The caught exception is passed on as the completion's Error.
                e2 = ex;

                if (asyncOp != null)
                {
                    string strMsg = "Caught exception: " + ex.ToString();
                    CompletionMethod(-10,
                                     0, 0, 0, 0, strMsg,
                                     e2,
                                     TaskCancelled(asyncOp.UserSuppliedState),
                                     asyncOp);
                }
            }
        }


        /// <summary>
        /// Obtain an image at target FSM position, regardless of device state.
        /// </summary>
        public int GetImageAtFSMPosition(uint uCommandFSMPosInMils, bool bUseGainCompensation, ref byte[] imageData, out uint uReportedFSMPositionInCounts, out uint uReportedFSMPositionInMils, out string strErrorMsg)
        {
            // Captures an image only after the mirror has held within 150 mils of the command for
            // 250 ms. Each poll captures an image, and a poll that fails or lands off target
            // restarts the settle timer. If settling takes more than one second overall, it gives
            // up with -120 and a timeout message. Otherwise it returns the status of one final
            // capture taken after settling.
            int nStatus = 0;
            strErrorMsg = string.Empty;

            uReportedFSMPositionInMils = 0;


            DateTime start = System.DateTime.Now;
            TimeSpan elapsed = System.DateTime.Now - start;

            // save time
            bool hasElapsed = false;

            // Start of the current settled stretch. Every failed or off-target poll resets it.
            DateTime previousTime = System.DateTime.Now;
            TimeSpan curElapsed = TimeSpan.FromMilliseconds(0);

            // Each iteration asks the camera for an image and the mirror position it reports.
            do
            {
                nStatus = m_hCamera.GetImageAtFSMPosition(uCommandFSMPosInMils, false, ref imageData, out uReportedFSMPositionInCounts, out uReportedFSMPositionInMils, out strErrorMsg);
                // The unsigned difference wraps, and the cast to int turns it back into a signed
                // value. For example, 5000 - 5100 becomes -100, whose absolute value is 100 and is
                // within tolerance.
                if (nStatus != 0 || Math.Abs((int)(uCommandFSMPosInMils - uReportedFSMPositionInMils)) > 150)
                {
                    previousTime = System.DateTime.Now;
                    curElapsed = TimeSpan.FromMilliseconds(0);
                }
                else
                {
                    // Time spent continuously within tolerance; it must reach 250 ms before the
                    // loop exits.
                    curElapsed = (System.DateTime.Now - previousTime);
                }

                elapsed = System.DateTime.Now - start;
                // Overall limit of one second. If it passes, this counts as a timeout even when
                // the last poll was settled.
                hasElapsed = (elapsed.TotalMilliseconds > 1000);
            }while ( curElapsed.TotalMilliseconds < 250 && !hasElapsed ) ;

            if (!hasElapsed)
            {
                // Takes one more image after settling and returns its status and reported
                // positions.
                nStatus = m_hCamera.GetImageAtFSMPosition(uCommandFSMPosInMils, false, ref imageData, out uReportedFSMPositionInCounts, out uReportedFSMPositionInMils, out strErrorMsg);
            }
            else
            {
                strErrorMsg = m_hCamera.ComponentName + " Camera timed-out attempting to move its focus mirror -- unable to acquire an image at " + uCommandFSMPosInMils.ToString() + " mils.";
                // A timeout keeps the image and reported positions from the last poll but returns
                // -120.
                nStatus = -120;
            }

            return nStatus;
        }

        #endregion
    
    }

    
}
