/*
 * Shows a splash form with the tunnel picture docked on its left, and stores a minimum display
 * time that callers read back through MinSplashTimeInMSec.
 */
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
/// <summary>
/// Summary description for SplashScreen.
/// </summary>
public class SplashScreen : System.Windows.Forms.Form  
{
	private System.Windows.Forms.PictureBox tunnelPictBox;
	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.IContainer components = null;

	/// <summary>
	/// The 6000 ms default is always overwritten, because the only constructor assigns this field.
	/// </summary>
	private int m_nMinSplashScreenDisplayTimeInMSec = 6000;

	public int MinSplashTimeInMSec { get { return m_nMinSplashScreenDisplayTimeInMSec; } }

	public SplashScreen(int minSplashTimeInMSec)
	{
		m_nMinSplashScreenDisplayTimeInMSec = minSplashTimeInMSec;

		//
		// Required for Windows Form Designer support
		//
		InitializeComponent();

		// This must come after InitializeComponent, since the picture box is created there.
		tunnelPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.TunnelPicture;
	
		// Replaces the designer's title; '\xAE' is the registered-trademark sign.
		this.Text = "AccuVision" + '\xAE' + " AV6010 Install Wizard Startup";
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		// Contained components are released only on explicit disposal, not on the finalizer path.
		if( disposing )
		{
			if( components != null ) 
				components.Dispose();
		}
		base.Dispose( disposing );
	}

	#region Windows Form Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
        this.tunnelPictBox = new System.Windows.Forms.PictureBox();
        ((System.ComponentModel.ISupportInitialize)(this.tunnelPictBox)).BeginInit();
        this.SuspendLayout();

        // 
        // tunnelPictBox
        // 
        this.tunnelPictBox.Dock = System.Windows.Forms.DockStyle.Left;
        this.tunnelPictBox.Location = new System.Drawing.Point(0, 0);
        this.tunnelPictBox.Name = "tunnelPictBox";
        this.tunnelPictBox.Size = new System.Drawing.Size(167, 266);
        this.tunnelPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
        this.tunnelPictBox.TabIndex = 0;
        this.tunnelPictBox.TabStop = false;
        // 
        // SplashScreen
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.ClientSize = new System.Drawing.Size(412, 266);
        this.ControlBox = false;
        this.Controls.Add(this.tunnelPictBox);
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "SplashScreen";
        this.Text = "Av6010 ";
        ((System.ComponentModel.ISupportInitialize)(this.tunnelPictBox)).EndInit();
        this.ResumeLayout(false);

	}
	#endregion

}
}
