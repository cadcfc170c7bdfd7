/*
 * Hosts a MicroStation ColorControl for the active model in a fixed tool-window form, seeded with
 * a given ElementColor. The constructor reaches into the control's child collection by index to
 * fill its text box and preview swatch and to wire the OK and Cancel buttons. ColorControlUser
 * holds the same control, so when a selection finishes with an update it refreshes the swatch and
 * text box. OK sets dlgResult and returnColor before closing, while Cancel closes and leaves
 * dlgResult as Cancel.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.WinForms.Controls;
using Bentley.UI.Controls.WinForms;

namespace PELTELIN.MicroStation.Forms.Dialogs
{
    public class ColorPicker : System.Windows.Forms.Form
    {

        public ElementColor returnColor;
        public uint returnColorIndex;
        public System.Drawing.Size controlSize;
        ColorControl colorPicker;
        /// <summary>
        /// Only the OK handler changes this, so callers read it after the form closes to tell OK
        /// from Cancel.
        /// </summary>
        public System.Windows.Forms.DialogResult dlgResult = System.Windows.Forms.DialogResult.Cancel;
        private System.ComponentModel.IContainer components = null;
        public ColorPicker(ElementColor elementColor)
        {
            InitializeComponent();
            ColorControlUser cuser = new ColorControlUser();
            this.colorPicker = new ColorControl(Session.Instance.GetActiveDgnModel(),
                 elementColor,  cuser);
            // The form takes the control's size, replacing the client size set in
            // InitializeComponent.
            this.controlSize = colorPicker.Size;
            this.Size = controlSize;
            // These casts assume the control's child order: tab control first, swatch second, then
            // the OK and Cancel buttons; a different order throws InvalidCastException.
            TabControl tabControl1 = (TabControl)colorPicker.Controls[0];
            TabPage controlPage1 = (TabPage)colorPicker.Controls[0].Controls[1];
            TabPage controlPage2 = (TabPage)colorPicker.Controls[0].Controls[2];
            colorPicker.Controls[0].Controls[0].Controls[0].Text = elementColor.ToString();
            ColorDisplay colorDisplay = (ColorDisplay)colorPicker.Controls[1];
            colorDisplay.Color = System.Drawing.Color.FromArgb(elementColor.Red, elementColor.Green, elementColor.Blue);
            colorPicker.Controls[2].Click += new EventHandler(OKButton_Click);
            colorPicker.Controls[3].Click += new EventHandler(CancelButton_Click);
            // Set after construction because the control needs this user object when it is
            // created.
            cuser.colorControl = colorPicker;
            Controls.Add(colorPicker);

        }

        private void OKButton_Click(object sender, EventArgs e)
        {

            dlgResult = DialogResult.OK;
            // Convert.ToUInt32 throws if the text box holds non-numeric or out-of-range text.
            uint colorValue = Convert.ToUInt32(colorPicker.Controls[0].Controls[0].Controls[0].Text);
            DgnModel activeDgnModel = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            ElementColor elementColor = new ElementColor(colorValue, activeDgnModel);
            // The returned color comes from the control's own selection.
            returnColor = colorPicker.SelectedColor;
            this.Close();

        }

        private void CancelButton_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(553, 489);
            this.ControlBox = false;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.Name = "ColorPicker";
            this.Text = "ColorPicker";
            this.ResumeLayout(false);
        }
    }

    class ColorControlUser : IColorControlUser
    {
        internal ColorControl colorControl;
        /// <summary>
        /// Returns bUpdate unchanged and refreshes the display only when it is true.
        /// </summary>
        public bool Finished(bool bUpdate)
        {
            if (bUpdate)
            {
                ColorDisplay colorDisplay = (ColorDisplay)colorControl.Controls[1];
                ElementColor selectedColor = colorControl.SelectedColor;
                colorDisplay.Color = System.Drawing.Color.FromArgb(selectedColor.Red, selectedColor.Green, selectedColor.Blue);
                TextBox newColor = (TextBox)(colorControl.Controls[0].Controls[0].Controls[0]);
                newColor.Text = selectedColor.ToString();
            }
            return bUpdate;
        }
    }
}
