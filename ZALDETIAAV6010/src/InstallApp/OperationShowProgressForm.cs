using System;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// A modal "please wait" window; whoever started the operation closes it when it ends.
    /// </summary>
    public partial class OperationShowProgressForm : Form
    {
        public OperationShowProgressForm()
        {
            InitializeComponent();
        }

        public void SetFormText(string message, string caption)
        {
            lblMessage.Text = message;
            this.Text = caption;
        }
    }
}
