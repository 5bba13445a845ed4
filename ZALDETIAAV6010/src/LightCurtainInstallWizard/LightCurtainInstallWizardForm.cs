/*
 * Collects the light curtain's height offset to the conveyor through a three-page wizard (start,
 * offset entry, summary) and commits it to the light curtain only when the summary page is left
 * with Finish. The constructor copies the current offset into a working field and sets the
 * photoeye distance to 0 when the tunnel reports no photoeye. After that, each edit of the text
 * box parses into the working field, and the offset page's Next is blocked until the text parses.
 * The summary page is built from the working field. Leaving it writes the offset to the light
 * curtain, logs a message on the main form and runs a tunnel save command. When the form closes,
 * WizardClosed subscribers learn whether the wizard ended through Finish.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

using Gui.Wizard;
using ZALDETIA.AV6010.InstallApp;

namespace ZALDETIA.AV6010.LightCurtainInstallWizard
{
    /// <summary>
    /// Wizard form that takes the light curtain's height offset to the conveyor, shows a summary,
    /// and writes it to the tunnel only when Finish is pressed.
    /// </summary>
    public class LightCurtainInstallWizardForm : Form
    {
		// designer components
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// The wizard shows its pages in the order given to Pages.AddRange in InitializeComponent:
		/// start, offset, then finish.
		/// </summary>
		private Gui.Wizard.Wizard wizard1;
		private Gui.Wizard.WizardPage LCStartWizPg;
		private Gui.Wizard.InfoPage infoPage1;
		private Gui.Wizard.WizardPage LCZOffsetWizPg;
		private Gui.Wizard.WizardPage LCFinishWizPg;
		private Gui.Wizard.WizardPage wizardPage1;
		private Gui.Wizard.Header hdrLCZOffset;
		private Gui.Wizard.InfoContainer infoContainer1;
		private System.Windows.Forms.Label lblZOffsetInfo;
		private System.Windows.Forms.Label lblZOffsetInstructions;
		private System.Windows.Forms.PictureBox lightCurtainZOffsetLayoutPictBox;
		private System.Windows.Forms.Label lblFinishPgInstructions;
		private System.Windows.Forms.Label lblZOffsetUnits;
		private System.Windows.Forms.TextBox txtZOffset;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.ErrorProvider errorProviderLightCurtainWiz;

		// components to the main install form
		private AV6010Install m_hMainForm;
		/// <summary>
		/// Read-only access to the owning install form, used here to post the log message when the
		/// configuration is saved.
		/// </summary>
		private AV6010Install MainForm { get { return m_hMainForm; } }

		/// <summary>
		/// Signature for WizardClosed; the event args carry whether the wizard ended through
		/// Finish.
		/// </summary>
		public delegate void WizardClosedEventHandler(Object sender, WizardFormClosedEventArgs e);
		public event WizardClosedEventHandler WizardClosed;
		/// <summary>
		/// Starts false. CloseFromFinished sets it to true and CloseFromCancel sets it to false,
		/// and the FormClosed handler reads whatever value it holds last.
		/// </summary>
		private bool m_bWizardClosedFromFinished = false;

		// components to the light curtain subsystem
		private LightCurtain m_hLightCurtain;

		// components to the wizard form
		private double m_dZOffsetWRTConveyorInUserUnits;

		#region Constructor & Initialization

		/// <summary>
		/// hMainForm and its Tunnel are used at once, so neither may be null when the form is
		/// built.
		/// </summary>
		public LightCurtainInstallWizardForm(AV6010Install hMainForm)
		{
			m_hMainForm = hMainForm;
			m_hLightCurtain = m_hMainForm.Tunnel.getLightCurtain;
			// If no photoeye present then set the LC clear zone start to 0.
			if (!m_hMainForm.Tunnel.IsPhotoeyePresentInTunnel())
				m_hLightCurtain.DistanceToPhotoeyeInUserUnits = 0.0;

			// Working copy of the offset. The light curtain itself is updated only in
			// LCFinishWizPg_CloseFromNext, so Cancel leaves its offset unchanged.
			m_dZOffsetWRTConveyorInUserUnits = m_hLightCurtain.ZOffsetWithRespectToConveyorInUserUnits;

			// Controls are created here, so every text and image assignment below must come after
			// this call.
			InitializeComponent();

			// The wizard control exists only after InitializeComponent, so these subscriptions
			// must follow it; Dispose removes them again.
			this.wizard1.CloseFromCancel		+=	new CancelEventHandler(this.wizard1_CloseFromCancel);
			this.wizard1.CloseFromFinished		+=	new Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);

			// Initial Wizard Page
			this.infoPage1.PageTitle = "This wizard enables you to set the Light Curtain's Z height offset to Conveyor." + Environment.NewLine + Environment.NewLine;
			// Replaces the PageText set by InitializeComponent; the PageTitle above likewise
			// replaces the designer title.
			this.infoPage1.PageText = "A tape measure is required to complete this wizard.";

			// Z Offset Wizard Page
			this.lblZOffsetInstructions.Text	= "1) Measure and enter the offset between the Light Curtain's zero height reference point and the Conveyor's surface.";
			this.lblZOffsetInstructions.Text	+= Environment.NewLine;
			this.lblZOffsetInstructions.Text	+= "2) Then select 'Next'.";
			this.lblZOffsetInfo.Text			= "The Height Offset is a positive value when the Light Curtain's zero height reference point is located above the Conveyor's surface.";
			this.lblZOffsetInfo.Text			+= Environment.NewLine;
			this.lblZOffsetInfo.Text			+= Environment.NewLine;
			this.lightCurtainZOffsetLayoutPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.LightCurtainZOffset;
			// Shown with three decimals, for example 1.5 becomes "1.500". Setting Text raises
			// TextChanged, which parses the value again into the working copy.
			this.txtZOffset.Text				= m_dZOffsetWRTConveyorInUserUnits.ToString("0.000");
			// The same units string is used in the finish summary and the log message, so all
			// three show the same units.
			lblZOffsetUnits.Text				= Tunnel.GetUserUnitsString();
		}

		/// <summary>
		/// Builds the controls and wires the page events (offset page ShowFromNext, ShowFromBack
		/// and CloseFromNext; finish page ShowFromNext and CloseFromNext), the text box TextChanged
		/// event and FormClosed; the texts set here are placeholders that the constructor
		/// overwrites.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LightCurtainInstallWizardForm));
			this.wizard1 = new Gui.Wizard.Wizard();
			this.LCStartWizPg = new Gui.Wizard.WizardPage();
			this.infoPage1 = new Gui.Wizard.InfoPage();
			this.LCFinishWizPg = new Gui.Wizard.WizardPage();
			this.infoContainer1 = new Gui.Wizard.InfoContainer();
			this.lblFinishPgInstructions = new System.Windows.Forms.Label();
			this.LCZOffsetWizPg = new Gui.Wizard.WizardPage();
			this.wizardPage1 = new Gui.Wizard.WizardPage();
			this.lblZOffsetUnits = new System.Windows.Forms.Label();
			this.txtZOffset = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.lblZOffsetInfo = new System.Windows.Forms.Label();
			this.lblZOffsetInstructions = new System.Windows.Forms.Label();
			this.lightCurtainZOffsetLayoutPictBox = new System.Windows.Forms.PictureBox();
			this.hdrLCZOffset = new Gui.Wizard.Header();
			this.errorProviderLightCurtainWiz = new System.Windows.Forms.ErrorProvider(this.components);
			this.wizard1.SuspendLayout();
			this.LCStartWizPg.SuspendLayout();
			this.LCFinishWizPg.SuspendLayout();
			this.infoContainer1.SuspendLayout();
			this.LCZOffsetWizPg.SuspendLayout();
			this.wizardPage1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.lightCurtainZOffsetLayoutPictBox)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.errorProviderLightCurtainWiz)).BeginInit();
			this.SuspendLayout();
			//
			// wizard1
			//
			this.wizard1.Controls.Add(this.LCZOffsetWizPg);
			this.wizard1.Controls.Add(this.LCFinishWizPg);
			this.wizard1.Controls.Add(this.LCStartWizPg);
			this.wizard1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.wizard1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.wizard1.Location = new System.Drawing.Point(0, 0);
			this.wizard1.Name = "wizard1";
			this.wizard1.Pages.AddRange(new Gui.Wizard.WizardPage[] {
				this.LCStartWizPg,
				this.LCZOffsetWizPg,
				this.LCFinishWizPg});
			this.wizard1.Size = new System.Drawing.Size(871, 601);
			this.wizard1.TabIndex = 0;
			this.wizard1.Load += new System.EventHandler(this.wizard1_Load);
			//
			// LCStartWizPg
			//
			this.LCStartWizPg.Controls.Add(this.infoPage1);
			this.LCStartWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LCStartWizPg.IsFinishPage = false;
			this.LCStartWizPg.Location = new System.Drawing.Point(0, 0);
			this.LCStartWizPg.Name = "LCStartWizPg";
			this.LCStartWizPg.Size = new System.Drawing.Size(871, 553);
			this.LCStartWizPg.TabIndex = 1;
			//
			// infoPage1
			//
			this.infoPage1.BackColor = System.Drawing.Color.White;
			this.infoPage1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.infoPage1.Image = ((System.Drawing.Image)(resources.GetObject("infoPage1.Image")));
			this.infoPage1.Location = new System.Drawing.Point(0, 0);
			this.infoPage1.Name = "infoPage1";
			this.infoPage1.PageText = "This wizard enables you to set the Light Curtain's height offset with respect to the Conveyor's surface.";
			this.infoPage1.PageTitle = "Welcome to the Light Curtain Install Wizard";
			this.infoPage1.Size = new System.Drawing.Size(871, 553);
			this.infoPage1.TabIndex = 0;
			//
			// LCFinishWizPg
			//
			this.LCFinishWizPg.Controls.Add(this.infoContainer1);
			this.LCFinishWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LCFinishWizPg.IsFinishPage = true;
			this.LCFinishWizPg.Location = new System.Drawing.Point(0, 0);
			this.LCFinishWizPg.Name = "LCFinishWizPg";
			this.LCFinishWizPg.Size = new System.Drawing.Size(871, 553);
			this.LCFinishWizPg.TabIndex = 3;
			this.LCFinishWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.LCFinishWizPg_CloseFromNext);
			this.LCFinishWizPg.ShowFromNext += new System.EventHandler(this.LCFinishWizPg_ShowFromNext);
			//
			// infoContainer1
			//
			this.infoContainer1.BackColor = System.Drawing.Color.White;
			this.infoContainer1.Controls.Add(this.lblFinishPgInstructions);
			this.infoContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.infoContainer1.Image = ((System.Drawing.Image)(resources.GetObject("infoContainer1.Image")));
			this.infoContainer1.Location = new System.Drawing.Point(0, 0);
			this.infoContainer1.Name = "infoContainer1";
			this.infoContainer1.PageTitle = "Completing the Light Curtain Configuration Wizard";
			this.infoContainer1.Size = new System.Drawing.Size(871, 553);
			this.infoContainer1.TabIndex = 0;
			//
			// lblFinishPgInstructions
			//
			this.lblFinishPgInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblFinishPgInstructions.Location = new System.Drawing.Point(170, 60);
			this.lblFinishPgInstructions.Name = "lblFinishPgInstructions";
			this.lblFinishPgInstructions.Size = new System.Drawing.Size(671, 326);
			this.lblFinishPgInstructions.TabIndex = 10;
			this.lblFinishPgInstructions.Text = "Instructions: ";
			//
			// LCZOffsetWizPg
			//
			this.LCZOffsetWizPg.Controls.Add(this.wizardPage1);
			this.LCZOffsetWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LCZOffsetWizPg.IsFinishPage = false;
			this.LCZOffsetWizPg.Location = new System.Drawing.Point(0, 0);
			this.LCZOffsetWizPg.Name = "LCZOffsetWizPg";
			this.LCZOffsetWizPg.Size = new System.Drawing.Size(871, 553);
			this.LCZOffsetWizPg.TabIndex = 2;
			this.LCZOffsetWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.LCZOffsetWizPg_CloseFromNext);
			this.LCZOffsetWizPg.ShowFromBack += new System.EventHandler(this.LCZOffsetWizPg_ShowFromBack);
			this.LCZOffsetWizPg.ShowFromNext += new System.EventHandler(this.LCZOffsetWizPg_ShowFromNext);
			//
			// wizardPage1
			//
			this.wizardPage1.Controls.Add(this.lblZOffsetUnits);
			this.wizardPage1.Controls.Add(this.txtZOffset);
			this.wizardPage1.Controls.Add(this.label7);
			this.wizardPage1.Controls.Add(this.lblZOffsetInfo);
			this.wizardPage1.Controls.Add(this.lblZOffsetInstructions);
			this.wizardPage1.Controls.Add(this.lightCurtainZOffsetLayoutPictBox);
			this.wizardPage1.Controls.Add(this.hdrLCZOffset);
			this.wizardPage1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.wizardPage1.IsFinishPage = false;
			this.wizardPage1.Location = new System.Drawing.Point(0, 0);
			this.wizardPage1.Name = "wizardPage1";
			this.wizardPage1.Size = new System.Drawing.Size(871, 553);
			this.wizardPage1.TabIndex = 0;
			//
			// lblZOffsetUnits
			//
			this.lblZOffsetUnits.AutoSize = true;
			this.lblZOffsetUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZOffsetUnits.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblZOffsetUnits.Location = new System.Drawing.Point(419, 410);
			this.lblZOffsetUnits.Name = "lblZOffsetUnits";
			this.lblZOffsetUnits.Size = new System.Drawing.Size(43, 19);
			this.lblZOffsetUnits.TabIndex = 32;
			this.lblZOffsetUnits.Text = "units";
			this.lblZOffsetUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// txtZOffset
			//
			this.txtZOffset.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.txtZOffset.Location = new System.Drawing.Point(340, 406);
			this.txtZOffset.Name = "txtZOffset";
			this.txtZOffset.Size = new System.Drawing.Size(70, 27);
			this.txtZOffset.TabIndex = 30;
			this.txtZOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.txtZOffset.TextChanged += new System.EventHandler(this.txtZOffset_TextChanged);
			//
			// label7
			//
			this.label7.AutoSize = true;
			this.label7.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.label7.Location = new System.Drawing.Point(131, 410);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(198, 19);
			this.label7.TabIndex = 31;
			this.label7.Text = "Light Curtain Height Offset";
			//
			// lblZOffsetInfo
			//
			this.lblZOffsetInfo.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZOffsetInfo.Location = new System.Drawing.Point(498, 207);
			this.lblZOffsetInfo.Name = "lblZOffsetInfo";
			this.lblZOffsetInfo.Size = new System.Drawing.Size(361, 319);
			this.lblZOffsetInfo.TabIndex = 29;
			this.lblZOffsetInfo.Text = "Info";
			//
			// lblZOffsetInstructions
			//
			this.lblZOffsetInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZOffsetInstructions.Location = new System.Drawing.Point(12, 74);
			this.lblZOffsetInstructions.Name = "lblZOffsetInstructions";
			this.lblZOffsetInstructions.Size = new System.Drawing.Size(847, 112);
			this.lblZOffsetInstructions.TabIndex = 28;
			this.lblZOffsetInstructions.Text = "Instructions: ";
			//
			// lightCurtainZOffsetLayoutPictBox
			//
			this.lightCurtainZOffsetLayoutPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lightCurtainZOffsetLayoutPictBox.Location = new System.Drawing.Point(12, 207);
			this.lightCurtainZOffsetLayoutPictBox.Name = "lightCurtainZOffsetLayoutPictBox";
			this.lightCurtainZOffsetLayoutPictBox.Size = new System.Drawing.Size(460, 161);
			this.lightCurtainZOffsetLayoutPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
			this.lightCurtainZOffsetLayoutPictBox.TabIndex = 27;
			this.lightCurtainZOffsetLayoutPictBox.TabStop = false;
			//
			// hdrLCZOffset
			//
			this.hdrLCZOffset.BackColor = System.Drawing.SystemColors.Control;
			this.hdrLCZOffset.CausesValidation = false;
			this.hdrLCZOffset.Description = "Configure the Light Curtain as a camera focus data source for the tunnel.";
			this.hdrLCZOffset.Dock = System.Windows.Forms.DockStyle.Top;
			this.hdrLCZOffset.Image = ((System.Drawing.Image)(resources.GetObject("hdrLCZOffset.Image")));
			this.hdrLCZOffset.Location = new System.Drawing.Point(0, 0);
			this.hdrLCZOffset.Name = "hdrLCZOffset";
			this.hdrLCZOffset.Size = new System.Drawing.Size(871, 64);
			this.hdrLCZOffset.TabIndex = 0;
			this.hdrLCZOffset.Title = "Light Curtain Configuration";
			//
			// errorProviderLightCurtainWiz
			//
			this.errorProviderLightCurtainWiz.ContainerControl = this;
			//
			// LightCurtainInstallWizardForm
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(871, 601);
			this.Controls.Add(this.wizard1);
			this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.MaximizeBox = false;
			this.Name = "LightCurtainInstallWizardForm";
			this.Text = "Light Curtain Install Wizard";
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.LightCurtainInstallWizard_FormClosed);
			this.wizard1.ResumeLayout(false);
			this.LCStartWizPg.ResumeLayout(false);
			this.LCFinishWizPg.ResumeLayout(false);
			this.infoContainer1.ResumeLayout(false);
			this.LCZOffsetWizPg.ResumeLayout(false);
			this.wizardPage1.ResumeLayout(false);
			this.wizardPage1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.lightCurtainZOffsetLayoutPictBox)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.errorProviderLightCurtainWiz)).EndInit();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Runs on the wizard control's Load event, so the form is centred when it first appears.
		/// </summary>
		private void wizard1_Load(object sender, EventArgs e)
		{
			CenterToScreen();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			// Removes the handlers added in the constructor so the wizard holds no references back
			// to this form after disposal.
			this.wizard1.CloseFromCancel		-=	new CancelEventHandler(this.wizard1_CloseFromCancel);
			this.wizard1.CloseFromFinished		-=	new Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);
			base.Dispose(disposing);
		}

		/// <summary>
		/// Raised by the wizard when Finish closes it; the flag set here is reported later by the
		/// FormClosed handler.
		/// </summary>
		private void wizard1_CloseFromFinished(object sender, EventArgs e)
		{
			// indicated that wizard was closed from finish button
			m_bWizardClosedFromFinished = true;
		}

		private void wizard1_CloseFromCancel(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Cancel always reports the wizard as not finished, even if Finish was pressed
			// earlier.
			m_bWizardClosedFromFinished = false;
		}

		/// <summary>
		/// Raises WizardClosed only when there are subscribers, passing this form as sender.
		/// </summary>
		private void LightCurtainInstallWizard_FormClosed(object sender, FormClosedEventArgs e)
		{
			if (WizardClosed != null)
			{
				WizardFormClosedEventArgs notifyMsg = new WizardFormClosedEventArgs();
				// False unless CloseFromFinished fired, so closing the window by any other means
				// reports the wizard as not finished.
				notifyMsg.m_bWizardFinished = m_bWizardClosedFromFinished;
				WizardClosed(this, notifyMsg);
			}
		}

		#endregion Constructor & Initialization

		#region Z Offset Wizard Page

		/// <summary>
		/// Runs when Next is pressed on the offset page. It parses the text again instead of
		/// trusting the value stored by TextChanged, so an unparsable entry cannot pass.
		/// </summary>
		private void LCZOffsetWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
		{
			// Clears any earlier error so a valid entry can move on.
			this.errorProviderLightCurtainWiz.SetError(this.lblZOffsetUnits, null);

			// If the sender is not a Wizard, no check is made and navigation goes ahead.
			Wizard hWizard = sender as Wizard;
			if (hWizard != null)
			{
				double dValue = 0;
				try
				{
					// parseFractionalData reports success through its return value and writes the
					// number into dValue by reference; dValue is used only when it returns true.
					if (AV6010Install.parseFractionalData(txtZOffset.Text, ref dValue))
					{
						m_dZOffsetWRTConveyorInUserUnits = dValue;
					}
					else
					{
						this.errorProviderLightCurtainWiz.SetError(this.lblZOffsetUnits, "Invalid numerical format.");
						txtZOffset.Focus();
						// Pointing e.Page at the current page keeps the wizard on this page until
						// the text parses.
						e.Page = hWizard.Page;
					}
				}
				catch
				{
					this.errorProviderLightCurtainWiz.SetError(this.lblZOffsetUnits, "Enter a valid height offset value.");
					txtZOffset.Focus();
					// Same as above: the wizard stays on this page when parsing throws.
					e.Page = hWizard.Page;
				}
			}
		}

		private void LCZOffsetWizPg_ShowFromBack(object sender, EventArgs e)
		{
			// Shows the stored value again, so text that never parsed is replaced by the last good
			// value.
			this.txtZOffset.Text = m_dZOffsetWRTConveyorInUserUnits.ToString("0.000");
			this.txtZOffset.Focus();
		}

		/// <summary>
		/// Formats the stored value to three decimals, for example 2.25 becomes "2.250", so the box
		/// always starts from the last value that parsed.
		/// </summary>
		private void LCZOffsetWizPg_ShowFromNext(object sender, EventArgs e)
		{
			this.txtZOffset.Text = m_dZOffsetWRTConveyorInUserUnits.ToString("0.000");
			this.txtZOffset.Focus();
		}

		/// <summary>
		/// Keeps the working copy and the error icon next to the units label in step with the text.
		/// The constructor and both Show handlers also trigger it when they set Text.
		/// </summary>
		private void txtZOffset_TextChanged(object sender, EventArgs e)
		{
			double dValue = 0;
			try
			{
				if (AV6010Install.parseFractionalData(txtZOffset.Text, ref dValue))
				{
					// The working copy is updated on every keystroke that parses, not only when
					// Next is pressed.
					m_dZOffsetWRTConveyorInUserUnits = dValue;
		
					// The limit is 36 inches expressed in user units and applies to either sign.
					// Exceeding it only shows a warning; Next still accepts the value because
					// CloseFromNext checks the format only.
					if (Math.Abs(m_dZOffsetWRTConveyorInUserUnits) > Tunnel.ConvertInchToUserUnits(36))
					{
						this.errorProviderLightCurtainWiz.SetError(this.lblZOffsetUnits, "Height Offset exceeds expected range.");
					}
					else
					{
						this.errorProviderLightCurtainWiz.SetError(this.lblZOffsetUnits, null);
					}
				}
				else
				{
					this.errorProviderLightCurtainWiz.SetError(this.lblZOffsetUnits, "Invalid numerical format.");
				}
			}
			catch
			{
				// When parsing throws, the working copy is reset to 0, unlike a plain format
				// failure, which keeps the previous value.
				m_dZOffsetWRTConveyorInUserUnits = 0;
				this.errorProviderLightCurtainWiz.SetError(this.lblZOffsetUnits, "Enter the Light Curtain Height Offset.");
			}
		}

		#endregion

		#region Finish Wizard Page

		/// <summary>
		/// Rebuilds the whole summary from the start each time the page is shown from Next, so
		/// going Back and forward again never adds the text twice.
		/// </summary>
		private void LCFinishWizPg_ShowFromNext(object sender, EventArgs e)
		{
            this.lblFinishPgInstructions.Text = "Light Curtain Configuration Summary";
            this.lblFinishPgInstructions.Text += Environment.NewLine;
            this.lblFinishPgInstructions.Text += Environment.NewLine;
			// The photoeye distance line appears only when the tunnel reports a photoeye; without
			// one, the constructor has already set that distance to 0.
			if (m_hMainForm.Tunnel.IsPhotoeyePresentInTunnel())
			{
				this.lblFinishPgInstructions.Text += String.Format("Light Curtain distance to Photoeye is" +
							": {0:F3} {1}.", m_hLightCurtain.DistanceToPhotoeyeInUserUnits, Tunnel.GetUserUnitsString());
				this.lblFinishPgInstructions.Text += Environment.NewLine;
			}

			// Zero falls into the "above" branch. A negative offset is printed with its minus
			// sign, for example "-2.000 ... below".
			if (m_dZOffsetWRTConveyorInUserUnits < 0)
			{
				// F3 gives three decimals, so an offset of -2 shows as "-2.000".
				this.lblFinishPgInstructions.Text += String.Format("Light Curtain is mounted" +
							" {0:F3} {1} below the Conveyor's" +
							" surface.", m_dZOffsetWRTConveyorInUserUnits, Tunnel.GetUserUnitsString());
			}
			else
			{
				this.lblFinishPgInstructions.Text += String.Format("Light Curtain is mounted" +
							" {0:F3} {1} above the Conveyor's" +
							" surface.", m_dZOffsetWRTConveyorInUserUnits, Tunnel.GetUserUnitsString());
			}
            this.lblFinishPgInstructions.Text += Environment.NewLine;
            this.lblFinishPgInstructions.Text += Environment.NewLine;
            // These three lines describe the three buttons: Finish saves, Back returns to the
            // offset page, and Cancel closes without writing the offset.
            this.lblFinishPgInstructions.Text += "Select 'Finish' to accept and save Light Curtain configuration.";
            this.lblFinishPgInstructions.Text += Environment.NewLine;
            this.lblFinishPgInstructions.Text += "Select 'Back' to modify the Light Curtain configuration.";
            this.lblFinishPgInstructions.Text += Environment.NewLine;
            this.lblFinishPgInstructions.Text += "Select 'Cancel' to discard the Light Curtain configuration.";

		}

		/// <summary>
		/// Runs when Finish is pressed on the last page. It is the only place that writes the
		/// working offset to the light curtain.
		/// </summary>
		private void LCFinishWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
		{
			// update internal model
			m_hLightCurtain.ZOffsetWithRespectToConveyorInUserUnits		= m_dZOffsetWRTConveyorInUserUnits;

            // The wording depends on whether a photoeye is present, matching the summary page;
            // both forms print values with three decimals.
            String message;
			if (m_hMainForm.Tunnel.IsPhotoeyePresentInTunnel())
			{
                message = String.Format("Light Curtain configuration " +
					"updated. Z Offset={0:F3}, Distance to PE={1:F3} {2}.",
					m_hLightCurtain.ZOffsetWithRespectToConveyorInUserUnits,
					m_hLightCurtain.DistanceToPhotoeyeInUserUnits, Tunnel.GetUserUnitsString());
			}
			else
			{
                message = String.Format("Light Curtain configuration " +
					"updated. Z Offset={0:F3} {1}.",
					m_hLightCurtain.ZOffsetWithRespectToConveyorInUserUnits,
					Tunnel.GetUserUnitsString());
			}

			// The log message is written before the save command runs, so it appears even if
			// saving to the tunnel fails.
			MainForm.addInfoMessage(message);

			// update XML
			Tunnel.SaveXMLParameterToTunnelCommand saveParam = new Tunnel.SaveXMLParameterToTunnelCommand(m_hMainForm.Tunnel);
			// Sends the updated light curtain parameters to the tunnel after the model has been
			// changed above.
			saveParam.Execute();
		}

		#endregion Finish Wizard Page
    }
}
