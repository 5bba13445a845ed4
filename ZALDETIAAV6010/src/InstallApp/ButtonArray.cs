/*
 * Lays out a vertical column of large buttons, one per tunnel device, inside a host panel, and
 * keeps them in the CollectionBase list in the order added. AddNewButton picks an icon from the
 * runtime type of the device object, and for cameras from mount position and viewed sides. It then
 * sizes, places and wires the button. Remove takes off the latest button, and Resize re-lays the
 * whole column against the panel's current width. The list and the panel's Controls are always
 * changed together, so index p in the list matches the p-th button from the top.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections;

namespace ZALDETIA.AV6010.InstallApp
{
    // Create an array of buttons.
    class ButtonArray : CollectionBase
    {

        // Construct with a host form.

        readonly Panel HostForm = null;

        /// <summary>
        /// The panel is kept for the object's life: every new button becomes its child, and
        /// centring is measured against its width.
        /// </summary>
        public ButtonArray(Panel host)
        {
            HostForm = host;
        }



    // Add a new button to the array.

    public Button AddNewButton(object tunnelObject, string strBtnText, EventHandler eventHandler)
    {

        // Add a new button.

        Button newButton = new Button();

        // The button is added to the list first, so Count already includes it when Top and Tag are
        // computed below.
        List.Add(newButton);

        HostForm.Controls.Add(newButton);

        // Change the new button's appearance.

        if (tunnelObject is Tunnel)
        {
            // A Tunnel gets the tunnel icon only when the text is exactly "Tunnel"; any other text
            // gives the verify icon.
            if (strBtnText == "Tunnel")
            {
                newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.TunnelIcon;
            }
            else
            {
                newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.VerifyIcon;
            }
        }
        else if (tunnelObject is Conveyor)
        {
            newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.ConveyorIcon;
        }
        else if (tunnelObject is Photoeye)
        {
            newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.PhotoeyeIcon;
        }
        else if (tunnelObject is LightCurtain)
        {
            newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.LightCurtainIcon;
        }
        else if (tunnelObject is Ranger)
        {
            newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.RangeFinderIcon;
        }
        else if (tunnelObject is Camera)
        {
            // Checks run in order bottom, top, side; a camera for which none of them returns true
            // keeps no image.
            Camera cam = (Camera)tunnelObject;
            if (cam.IsBottomMountedCamera())
            {
                newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.BottomCameraIcon;
            }
            else if (cam.IsTopMountedCamera())
            {
                newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.TopCameraIcon;
            }
            else if (cam.IsSideMountedCamera())
            {
                // Side cameras viewing two sides get a corner icon chosen by left/right and
                // front/back, others a plain side icon; right is assumed whenever
                // IsLeftSideMountedCamera is false.
                if (cam.CanViewTwoPackageSides())
                {
                    if (cam.IsLeftSideMountedCamera())
                    {
                        if (cam.CanViewPackageFrontSide())
                        {
                            newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.LeftFrontCameraIcon;
                        }
                        else
                        {
                            newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.LeftBackCameraIcon;
                        }
                    }
                    else
                    {
                        if (cam.CanViewPackageFrontSide())
                        {
                            newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.RightFrontCameraIcon;
                        }
                        else
                        {
                            newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.RightBackCameraIcon;
                        }
                    }
                }
                else
                {
                    if (cam.IsLeftSideMountedCamera())
                    {
                        newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.LeftSideCameraIcon;
                    }
                    else
                    {
                        newButton.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.RightSideCameraIcon;
                    }
                }
            }
        }
        else
        {
            // After this message the button is still styled, placed and returned, just without an
            // image.
            AV6010Install.AV6010_ErrorMessageBox("Error: Cannot assign button an icon -- unknown tunnel device type");
        }

        newButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
        newButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
        newButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
        newButton.FlatStyle = FlatStyle.Standard;

        newButton.Width = 210;
        newButton.Height = 80;
        // Example: adding the third button gives Count 3, so Top = 2 * (80 + 10) + 15 = 195, with
        // 10 pixels between buttons.
        newButton.Top = (Count - 1) * (newButton.Height+10) + 15;
        // Centres the button; a panel narrower than 210 pixels gives a negative Left.
        newButton.Left = (HostForm.Size.Width - newButton.Size.Width) / 2;
        // Tag holds the 1-based position at the time of adding and is not renumbered by Remove or
        // Resize.
        newButton.Tag = Count;
        newButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.0F, System.Drawing.FontStyle.Bold);
        newButton.ForeColor=System.Drawing.Color.DarkBlue;
        newButton.Text = strBtnText;
        newButton.Click += new EventHandler(eventHandler);


        return newButton;
    }

    // Remove last button from the array.

    public void Remove()
    {

        // Check bounds.

        if (Count > 0)
        {

            // Detaches the control from the panel while the indexer can still reach it through the
            // list.
            HostForm.Controls.Remove(this[Count - 1]);

            List.RemoveAt(Count - 1);

        }

    }

    // Return selected button.

    public Button this[int Index]
    {

        get
        {

            // An index outside 0..Count-1 throws ArgumentOutOfRangeException from the underlying
            // list.
            return ((Button)List[Index]);

        }

    }

    // Example Click handler.

    public void ClickHandler(object sender, System.EventArgs e)
    {

        // Shows the button's 1-based Tag.
        MessageBox.Show("You have clicked button " + ((Button)sender).Tag);

    }

    public void Resize()
    {
            for (int p = 0; p < Count; p++)
            {

            Button button = (Button)List[p];

            // Uses the same spacing as AddNewButton with a 0-based p, so p = 2 gives 195 again,
            // matching the Top set when that button was added.
            button.Top = p * (button.Height + 10) + 15;

            button.Left = (HostForm.Size.Width - button.Size.Width) / 2;

            }
        }

    }
}
