using System;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Help › About: the program's name and version, closed with OK.
    /// </summary>
    public partial class AboutAppForm : Form
    {
        public AboutAppForm()
        {
            InitializeComponent();
            this.Text = "About " + AV6010Install.strDefaultWndCaption;
            lblProductName.Text = AV6010Install.strDefaultWndCaption;
            lblVersion.Text = "Version " + Application.ProductVersion;
        }
    }
}
