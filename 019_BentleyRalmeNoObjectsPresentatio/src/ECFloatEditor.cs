using System;
using System.Windows.Forms;
using Bentley.ECObjects.Instance;
using Bentley.UI.Controls.WinForms;
using System.ComponentModel;
using Bentley.EC.Controls;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// ECFloatEditor is a utility form that allows for inline editing of an EC property value
    /// using the type editor  of the EC property value.
    /// </summary>
    /// <remarks>
    /// Use the ECFloatEditor to create custom EC property value editors that are raised from
    /// a separate form. This provides a way to provide an EC-generic editor if computed property
    /// editors are not appropriate or desired.
    /// </remarks>
    internal class ECFloatEditor : Form
    {
#region fields
        private System.ComponentModel.Container components = null;
        Bentley.UI.Controls.WinForms.TypeEditorControl typeEditorControl;

        IECPropertyValue m_propValue;
        PropertyDescriptor m_propDescriptor;

        static string s_lastPropertyChanged = null;


        /// <summary>
        /// Flag to indicate exclusive property edit in progress.
        /// </summary>
        /// <remarks>
        /// When set all property changed events in the system are
        /// blocked.
        /// </remarks>
        static bool s_inPropertyEdit = false;
        bool m_init = false;

#endregion
#region construct
        /// <summary>
        /// ECFloatEditor constructor
        /// </summary>
        /// <param name="propValue">EC property value.</param>
        public ECFloatEditor(IECPropertyValue propValue)
        {
            this.m_propValue = propValue;
            InitializeComponent();
        }
        public ECFloatEditor(PropertyDescriptor propDescriptor, IECPropertyValue propValue)
        {
            this.m_propDescriptor = propDescriptor;
            this.m_propValue = propValue;
            InitializeComponent();
        }

#endregion

#region methods

        /// <summary>
        /// Tests whether an exclusive property edit is in progress.
        /// </summary>
        public static bool InPropertyEdit
        {
            get { return s_inPropertyEdit; }
        }

        /// <summary>
        /// EC property value for edit.
        /// </summary>
        public IECPropertyValue PropertyValue
        {
            get { return m_propValue; }
        }

        /// <summary>
        /// Test whether property changed message originated with the editor.
        /// </summary>
        public bool NeedToRestart
        {
            get
            {
                if (this.m_propValue != null)
                {
                    // s_lastPropertyChanged is static, so it holds the name from whichever editor
                    // was started last. A second editor for a property with the same name also
                    // reports true here. If both m_propValue and m_propDescriptor are null, this
                    // getter throws.
                    if (this.m_propValue.Property.Name == s_lastPropertyChanged)
                        return true;
                }
                else
                {
                    if (this.m_propDescriptor.Name == s_lastPropertyChanged)
                        return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Initialize the type editor for this EC value.
        /// </summary>
        /// <remarks>
        /// The ECTypeEditorControl is initialized by the EC property value, including 
        /// the proper EC type editor.
        /// </remarks>
        private void InitTypeEditor()
        {
            // StartForm and StringValue both call this method, so the guard makes initialization
            // and the event subscriptions happen only once per form.
            if (m_init == true)
                return;
            m_init = true;
            // This null test matches the one in InitializeComponent, so each cast below finds the
            // control type that was created there.
            if (m_propDescriptor == null)
            {
                var tecontrol = (typeEditorControl) as Bentley.RalmeNo.UI.Controls.ECTypeEditorControl;
                tecontrol.InitializeControl(m_propValue);

                // Only the EC value path forwards the control's change events. An editor built
                // from a PropertyDescriptor never raises AfterChange or BeforeChange.
                tecontrol.AfterChange += new EventHandler<ValueChangeEventArgs>(TypeEditorControl_AfterChange);
                tecontrol.BeforeChange += new EventHandler<ValueChangeEventArgs>(TypeEditorControl_BeforeChange);
            }
            else
                (typeEditorControl as Bentley.RalmeNo.UI.Controls.TypeEditorControl).InitializeControl(this.m_propDescriptor, this.m_propDescriptor.GetValue(null));
        }

        /// <summary>
        /// Start the form/editor.
        /// </summary>
        /// <param name="pt">Start point in screen coordinates.</param>
        /// <remarks>
        /// The editor form is positioned at the given screen coordinates and raised.
        /// </remarks>
        public void StartForm(System.Drawing.Point pt)
        {
            // need to init first in order to set the EC property
            // name that differentiates from other editors for the
            // same EC property.
            InitTypeEditor();

            // Recording the name lets NeedToRestart recognise property changed messages caused by
            // this edit.
            if (m_propValue != null)
                s_lastPropertyChanged = this.m_propValue.Property.Name;
            else
                s_lastPropertyChanged = this.m_propDescriptor.Name;

            // This shows the popup 10 pixels below the given point, so the text box does not sit
            // under the cursor. For example, (300, 200) becomes (300, 210). Location is honoured
            // because StartPosition is Manual.
            pt.Y += 10;
            Location = pt;
            Visible = true;

            // With all text selected, the first keystroke replaces the old value.
            this.typeEditorControl.SelectAllTextBox();
        }

        /// <summary>
        /// Value from type editor control after edit.
        /// </summary>
        public string StringValue
        {
            get
            {
                InitTypeEditor();
                var ctrl = (typeEditorControl) as Bentley.RalmeNo.UI.Controls.ECTypeEditorControl;
                if (ctrl != null)
                    return ctrl.StringValue;

                // else is must be the type editor control derivative direct from EC types.
                var ctrl2 = (typeEditorControl) as Bentley.RalmeNo.UI.Controls.TypeEditorControl;
                if (ctrl2 != null)
                    return ctrl2.StringValue;
                // Neither known control type was found, so there is no value to read.
                return string.Empty;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Record exclusive editor in progress.
        /// </summary>
        /// <param name="value"></param>
        protected override void SetVisibleCore(bool value)
        {
            base.SetVisibleCore(value);
            // Visible is read after the base call so the flag follows the state that was actually
            // applied. The flag is static and shared by all editors, so hiding any instance clears
            // it.
            s_inPropertyEdit = Visible;
        }
#endregion

#region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            if (m_propDescriptor == null)
                this.typeEditorControl = new Bentley.RalmeNo.UI.Controls.ECTypeEditorControl();
            else
                this.typeEditorControl = new Bentley.RalmeNo.UI.Controls.TypeEditorControl();
            this.SuspendLayout();
            // 
            // typeEditorControl
            // 
            this.typeEditorControl.BackColor = System.Drawing.SystemColors.MenuText;
            this.typeEditorControl.ForeColor = System.Drawing.SystemColors.Menu;
            this.typeEditorControl.Location = new System.Drawing.Point(0, 0);
            this.typeEditorControl.Name = "typeEditorControl";
            this.typeEditorControl.Size = new System.Drawing.Size(120, 20);
            this.typeEditorControl.TabIndex = 1;
            this.typeEditorControl.TabStop = true;
            this.typeEditorControl.KeyDown += new KeyEventHandler(this.TypeEditorControl_KeyDown);
            //
            // ECFloatEditor
            //
            this.ClientSize = new System.Drawing.Size(119, 20);
            this.Controls.Add(this.typeEditorControl);
            this.FormBorderStyle = FormBorderStyle.None;
            this.KeyPreview = true;
            this.Name = "ECFloatEditor";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.Manual;
            this.Text = "ECFloatEditor";
            this.Load += new System.EventHandler(this.ECFloatEditor_Load);
            this.Deactivate += new EventHandler(ECFloatEditor_Deactivate);
            
            this.ResumeLayout(false);
        }

        private void ECFloatEditor_Load(object sender, EventArgs e)
        {
            // The form takes the control's size (120 x 20), overriding the designer ClientSize of
            // 119 x 20.
            this.Height = typeEditorControl.Height;
            this.Width = typeEditorControl.Width;
        }

        private void ECFloatEditor_Deactivate(object sender, EventArgs e)
        {
            // Losing activation ends the edit. Hiding the form also clears the exclusive edit flag
            // through SetVisibleCore.
            this.Visible = false;
        }

        private void TypeEditorControl_KeyDown(object sender, KeyEventArgs e)
        {
            // Escape clears the recorded name, so NeedToRestart no longer matches this property
            // after a cancelled edit.
            if (e.KeyCode == Keys.Escape)
                s_lastPropertyChanged = "";
        }

        private void TypeEditorControl_AfterChange(object sender, ValueChangeEventArgs e)
        {
            if (this.AfterChange != null)
                AfterChange(this, e);
        }

        private void TypeEditorControl_BeforeChange(object sender, ValueChangeEventArgs e)
        {
            if (this.BeforeChange != null)
                BeforeChange(this, e);
        }

        /// <summary>
        /// Event used to fire BeforeChange event
        /// </summary>
        /// <remarks>
        /// The BeforeChange event informs when the control loses focus and the value should be saved.
        /// </remarks>
        public event EventHandler<ValueChangeEventArgs> BeforeChange;

        /// <summary>
        /// Event used to fire AfterChange event
        /// </summary>
        /// <remarks>
        /// The AfterChange event informs when the value changes due to user input.
        /// </remarks>
        public event EventHandler<ValueChangeEventArgs> AfterChange;

#endregion
    }
}
