using System;
using System.ComponentModel;
using System.Windows.Forms;

// Used for the main AV6010 Install application specific code.
using ZALDETIA.AV6010.InstallApp;

namespace ZALDETIA.AV6010.InstallApp
{
    public class TunnelComponent : IDisposable
    {
        /// <summary>
        /// The tunnel and component type are fixed at construction and have no setters.
        /// </summary>
        private Tunnel m_hTunnel;

        private String m_strName;
        private TunnelComponentType m_eTunnelComponentType;
        private TunnelComponentStatus m_eCalibrationStatus;
        private bool m_bSaveRequired;
        private bool m_bXMLParameterReadOK;
        private bool m_bDisposed = false;

        #region "public members"

        public Tunnel Tunnel
        {
            get
            {
                return m_hTunnel;
            }
        }
 
        public String ComponentName
        {
            get { return m_strName; }
            set { m_strName = value; }
        }

        public TunnelComponentType ComponentType
        {
            get { return m_eTunnelComponentType; }
        }

        public TunnelComponentStatus CalibrationStatus
        {
            get { return m_eCalibrationStatus; }
            set { m_eCalibrationStatus = value; }
        }

        public bool SaveRequired
        {
            get { return m_bSaveRequired; }
            set { m_bSaveRequired = value; }
        }

        public bool XMLParameterDataValid
        {
            get {return m_bXMLParameterReadOK;}
            set {m_bXMLParameterReadOK = value;}
        }


        #endregion

        #region "public methods"

        public TunnelComponent(Tunnel hTunnel, String strName, TunnelComponentType eType)
		{			
            m_hTunnel = hTunnel;
            // Trim throws on a null name, so a name must always be supplied; any surrounding
            // whitespace is dropped from the stored name.
            m_strName = strName.Trim();
            m_eTunnelComponentType = eType;
            // Every component starts uncalibrated, with the save-required and valid-setup-data
            // flags false.
            m_eCalibrationStatus = TunnelComponentStatus.NotCalibrated;			
		}
        
        public void Dispose()
        {
            // true: dispose all managed and unmanaged resources.
            Dispose(true);

            // After an explicit Dispose the finalizer is not needed, so it is skipped.
            System.GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {

            // The flag makes a second Dispose call a no-op. This class releases nothing itself; it
            // only records that disposal happened.
            if (!m_bDisposed)
            {
                m_bDisposed = true;
            }
        }
        /// <summary>
        /// Runs only when Dispose was never called, and passes false.
        /// </summary>
        ~TunnelComponent()
        {
            Dispose(false);
        }

        /// <summary>
		///  This method is called to trigger one-time screen updates at screen initialization time or
		///  to update the display during a manual stream
		/// </summary>
        public virtual int UpdateTunnelParameters(bool bReadParam)
        {
            // The base ignores bReadParam and always returns 0.
            int iRet = 0;

            return iRet;
        }

        /// <summary>
        ///  This method is called to initialize any parameters which are used by the HMI
        ///  software but are not directly affected by user selection
        /// </summary>
        public virtual int initialize()
        {
            int iRet = 0;

            return iRet;
        }

        public virtual void FormClickHandler(object sender, System.EventArgs e)
        {
            AV6010Install.AV6010_MessageBox("Tunnel Component Button Handler: You have clicked a button.");
        }

		/// <summary>
		///  This method is called to write the Tunnel Parameter Setup to each Tunnel Component
		/// </summary>
		public virtual string WriteAutoCalSetupParameters()
		{
            // The base writes nothing and returns an empty string.
            string err = string.Empty;
			return err;
		}

        #endregion
    }
}
