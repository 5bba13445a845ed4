/*
 * Each interface with at least one IPv4 address becomes one list row and is stored at the same
 * position in a parallel list, so a row index maps back to its interface. The selection handler
 * uses that mapping to set the public field, and the constructor disables OK when no row was
 * added.
 */
using System;
using System.Collections.Generic;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Lets the user pick the PC's interface on the tunnel network. Only interfaces holding an
    /// IPv4 address are listed (the loopback one included); selectedInterface follows the
    /// highlighted row, the first one to start with.
    /// </summary>
    public partial class NetworkInterfaceSelectForm : Form
    {
        public NetworkInterface selectedInterface;
        /// <summary>
        /// Kept in step with lstInterfaces.Items: row i shows interface i, so both must be added
        /// together and in the same order.
        /// </summary>
        private List<NetworkInterface> m_listedInterfaces = new List<NetworkInterface>();

        public NetworkInterfaceSelectForm()
        {
            InitializeComponent();
            foreach (NetworkInterface networkInterface in NetworkInterface.GetAllNetworkInterfaces())
            {
                string strAddresses = String.Empty;
                foreach (UnicastIPAddressInformation uniIPinfo in networkInterface.GetIPProperties().UnicastAddresses)
                {
                    if (uniIPinfo.Address.AddressFamily == AddressFamily.InterNetwork)
                    {
                        // Addresses are joined with ", ", so an interface holding two IPv4
                        // addresses shows both before the name.
                        strAddresses += (strAddresses.Length > 0 ? ", " : "") + uniIPinfo.Address.ToString();
                    }
                }
                if (strAddresses.Length > 0)
                {
                    m_listedInterfaces.Add(networkInterface);
                    lstInterfaces.Items.Add(strAddresses + "  --  " + networkInterface.Name + " (" + networkInterface.Description + ")");
                }
            }
            if (lstInterfaces.Items.Count > 0)
            {
                // Setting SelectedIndex raises SelectedIndexChanged, which fills selectedInterface
                // before the dialog is shown.
                lstInterfaces.SelectedIndex = 0;
            }
            // With no rows, OK stays disabled and selectedInterface stays null, so the dialog
            // cannot return OK.
            btnOK.Enabled = (lstInterfaces.Items.Count > 0);
        }

        private void lstInterfaces_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedIndex is -1 when the selection is cleared, and the previous
            // selectedInterface is then kept.
            if (lstInterfaces.SelectedIndex >= 0)
            {
                selectedInterface = m_listedInterfaces[lstInterfaces.SelectedIndex];
            }
        }
    }
}
