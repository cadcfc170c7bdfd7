/*
 * Binds a WinForms check box to a PropertyDescriptor, mapping the property's value, whether a
 * string, a BoolEntry or a bool, to a CheckState. A user toggle writes the new bool back through
 * the descriptor, or through an EC property value for structure descriptors, and raises
 * BeforeChange and AfterChange around the write. Changes made elsewhere come back through the
 * descriptor's value-changed notification, and m_updatingValue stops the control from reacting to
 * its own writes. The parameterless constructor binds nothing, so InitializeControl must be called
 * before the control reflects a property.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using Bentley.EC.Controls;

namespace Bentley.RalmeNo.UI.Controls
{
    [System.Drawing.ToolboxBitmap(typeof(ECCheckBoxControl), "Bentley.RalmeNo.UI.Controls.ECTypeEditorControl.ECTypeEditorControl.bmp")]
    [System.ComponentModel.ToolboxItem(true)]
    public class CheckBoxControl : CheckBox
    {        /// <summary>
        /// Constructor
        /// </summary>
        public CheckBoxControl()
            : base()
        {

        }
        /// <summary>
        /// Initializes the control. It will be called after the InlineEditor component instantiating this control has its Context and Property properties set with values.
        /// </summary>
        public void InitializeControl(System.ComponentModel.PropertyDescriptor propertyDescriptor)
        {
            // Re-initialising first detaches from the previous descriptor, so the old subscription
            // can no longer overwrite this control's state.
            if (null != m_propertyDescriptor)
            {
                if (m_propertyDescriptor.SupportsChangeEvents)
                    m_propertyDescriptor.RemoveValueChanged(this, PropertyValueChanged);
                m_propertyDescriptor = null;
                m_propValue = null;
            }
            m_propertyDescriptor = propertyDescriptor;
            // For example, category "General" and name "Visible" give the name
            // "General::Visible::CheckBox".
            this.Name = m_propertyDescriptor.Category + "::" + m_propertyDescriptor.Name + "::CheckBox";
            // The check is on the runtime type name. For such descriptors the value is read and
            // written through m_propValue rather than GetValue and SetValue.
            if (m_propertyDescriptor.GetType().Name == "StructurePropertyDescriptor")
            {
                m_propValue = Bentley.ECObjects.UI.ECMultiInstancePropertyAdapter.GetPropertyValueFromPropertyDescriptor(m_propertyDescriptor);
            }
            // With centred alignment and empty text, the control shows only the box.
            this.CheckAlign = ContentAlignment.MiddleCenter;
            Text = "";
            if (null != m_propertyDescriptor)
            {
                // Setting the initial state can raise CheckedChanged, but OnCheckedChanged then
                // finds the descriptor state equal to CheckState, so nothing is written back.
                CheckState = GetPropertyDescriptorState();
            }
            if ((null != m_propertyDescriptor) && m_propertyDescriptor.SupportsChangeEvents)
            {
                // The subscription is added after the initial state is set, so that initial read
                // does not go through PropertyValueChanged.
                m_propertyDescriptor.AddValueChanged(this, PropertyValueChanged);
            }
        }
        /// <summary>
        /// Constructor
        /// </summary>
        public CheckBoxControl(System.ComponentModel.PropertyDescriptor propertyDescriptor)
            : base()
        {
            InitializeControl(propertyDescriptor);
        }
        public System.ComponentModel.PropertyDescriptor PropertyDescriptor
        {
            get
            {
                return m_propertyDescriptor;
            }
        }
        /// <summary>
        /// The getter yields "True" or "False". The setter parses through Convert.ToBoolean, where
        /// null gives false and text other than true or false throws.
        /// </summary>
        public string StringValue
        {
            get
            {
                return Checked.ToString();
            }
            set
            {
                this.Checked = System.Convert.ToBoolean(value);
            }
        }
        /// <summary>
        /// The "varies" string maps to Indeterminate. Other strings map to Checked only when they
        /// parse as true, so unparsable text counts as Unchecked. BoolEntry uses its Value, and any
        /// other value is unboxed as bool.
        /// </summary>
        private System.Windows.Forms.CheckState GetPropertyDescriptorState()
        {
            if (null != m_propertyDescriptor)
            {
                Object value = m_propertyDescriptor.GetValue(null);
                if (null != m_propValue)
                {
                    value = m_propValue.NativeValue;
                }

                if (value is string strValue)
                {
                    if (strValue == Formatting.ECHelper.VariesString)
                        return System.Windows.Forms.CheckState.Indeterminate;

                    if (Boolean.TryParse(strValue, out bool boolValue))
                    {
                        return boolValue == false ? System.Windows.Forms.CheckState.Unchecked : System.Windows.Forms.CheckState.Checked;
                    }
                    else
                        return System.Windows.Forms.CheckState.Unchecked;
                }
                else if (value is Objects.BoolEntry boolValue)
                {
                    return boolValue.Value == false ? System.Windows.Forms.CheckState.Unchecked : System.Windows.Forms.CheckState.Checked;
                }
                else
                {
                    return (bool)value == false ? System.Windows.Forms.CheckState.Unchecked : System.Windows.Forms.CheckState.Checked;
                }
            }
            return System.Windows.Forms.CheckState.Unchecked;
        }
        /// <summary>
        /// The written value keeps the current value's shape: a BoolEntry is replaced by a new
        /// BoolEntry, and anything else receives a plain bool.
        /// </summary>
        private void SetPropertyValueBoolValue(bool newValue)
        {
            if (null != m_propertyDescriptor)
            {
                Object value = m_propertyDescriptor.GetValue(null);
                if (null != m_propValue)
                {
                    value = m_propValue.NativeValue;
                }
                if (value is Objects.BoolEntry)
                {
                    Bentley.RalmeNo.Objects.BoolEntry editedValue = new Objects.BoolEntry(newValue, false);
                    if (null != m_propValue)
                    {
                        m_propValue.NativeValue = editedValue;
                    }
                    else
                        m_propertyDescriptor.SetValue(null, editedValue);
                }
                else
                {
                    m_propertyDescriptor.SetValue(null, newValue);
                }

            }
        }
        internal void SyncValue()
        {
            // State is assigned only when it differs, which avoids a redundant CheckedChanged
            // round trip.
            System.Windows.Forms.CheckState newState = GetPropertyDescriptorState();
            if (null != m_propertyDescriptor && newState != CheckState)
            {
                CheckState = newState;

            }
        }
        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            base.OnPaint(e);

            // The focus rectangle spans the whole client area after the base painting.
            if (Focused)
                ControlPaint.DrawFocusRectangle(e.Graphics, ClientRectangle);
        }
        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            // Repainting after the click refreshes the focus rectangle drawn in OnPaint.
            Invalidate();
        }
        protected override void OnCheckedChanged(EventArgs e)
        {
            if (null != m_propertyDescriptor && !m_propertyDescriptor.IsReadOnly)
            {
                try
                {
                    // If the descriptor already holds the new state, the change came from the
                    // property itself, for example through PropertyValueChanged or SyncValue. In
                    // that case no write is made and no event is raised. On read-only descriptors
                    // the box still toggles, but nothing is stored.
                    CheckState oldState = GetPropertyDescriptorState();
                    CheckState newState = CheckState;
                    if (oldState != newState)
                    {
                        // Makes PropertyValueChanged ignore the notification from this write. The
                        // field is per instance, so other controls still receive the notification.
                        // The finally clears it even if a handler or the write throws.
                        m_updatingValue = true;
                        OnBeforeChange(oldState, newState);
                        SetPropertyValueBoolValue(Checked);
                        OnAfterChange(oldState, newState);
                    }
                }
                finally
                {
                    m_updatingValue = false;
                }
            }
            base.OnCheckedChanged(e);
        }
        /// <summary>
        /// The descriptor raises this after any change to the property, and this control's own
        /// writes are filtered out by m_updatingValue.
        /// </summary>
        void PropertyValueChanged(object sender, System.EventArgs args)
        {
            if (!m_updatingValue)
            {
                CheckState = GetPropertyDescriptorState();
            }
        }
        /// <summary>
        /// The old and new values are passed as boxed CheckState values, not as the property's
        /// native value.
        /// </summary>
        void OnBeforeChange(object oldValue, object newValue)
        {
            if (null != BeforeChange)
                BeforeChange(this, new ValueChangeEventArgs(oldValue, newValue));
        }
        void OnAfterChange(object oldValue, object newValue)
        {
            if (null != AfterChange)
                AfterChange(this, new ValueChangeEventArgs(oldValue, newValue));
        }
        /// <summary>
        /// Implement this event to collect the changed data
        /// </summary>
        public event EventHandler<ValueChangeEventArgs> BeforeChange;
        public event EventHandler<ValueChangeEventArgs> AfterChange;

        System.ComponentModel.PropertyDescriptor m_propertyDescriptor;
        Bentley.ECObjects.Instance.IECPropertyValue m_propValue;
        /// <summary>
        /// This is true only while OnCheckedChanged writes the value.
        /// </summary>
        bool m_updatingValue = false;
    }

}
