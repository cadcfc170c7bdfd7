/*
 * A Windows Forms check box kept in step with one boolean EC property value. InitializeControl
 * binds the control, subscribes to the owning instance's change event and loads the checked state.
 * A user toggle runs through OnCheckedChanged, which raises BeforeChange, writes the property and
 * raises AfterChange. Changes made elsewhere come back through ECPropertyValueChanged or
 * SyncValue. The m_updatingValue flag lets the control ignore the change event raised by its own
 * write.
 */
using Bentley.RalmeNo.Objects;
using Bentley.EC.Controls;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.Formatting;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Bentley.RalmeNo.UI.Controls
    {
    [ToolboxBitmap(typeof(ECCheckBoxControl), "Bentley.RalmeNo.UI.Controls.ECTypeEditorControl.ECTypeEditorControl.bmp")]
    [ToolboxItem(true)]
    public class ECCheckBoxControl : CheckBox, IPropertyProviderTypeDescriptorContext
        {
        private IECPropertyValue m_ecPropertyValue;
        public event EventHandler<ValueChangeEventArgs> BeforeChange;
        public event EventHandler<ValueChangeEventArgs> AfterChange;
        /// <summary>
        /// This is per instance, so an edit in one checkbox silences only its own change handler
        /// until it finishes.
        /// </summary>
        private bool m_updatingValue = false;

        /// <summary>
        /// Leaves the control unbound, so nothing is read, written or listened to until
        /// InitializeControl is called.
        /// </summary>
        public ECCheckBoxControl()
            {
        }

        public void InitializeControl(IECPropertyValue ecPropertyValue)
            {
            // Rebinding detaches the handler from the previous instance first, so that instance's
            // changes no longer reach this control.
            if (m_ecPropertyValue != null)
                {
                m_ecPropertyValue.Instance.ECPropertyValueChanged -= new ECPropertyValueChangedHandler(ECPropertyValueChanged);
                m_ecPropertyValue = null;
                }

            m_ecPropertyValue = ecPropertyValue;
            this.Name = m_ecPropertyValue.Property.Name + "::CheckBox";
            this.CheckAlign = ContentAlignment.MiddleCenter;
            this.Text = "";
            // The initial checked state is loaded for all properties; read-only ones are not
            // written back by OnCheckedChanged.
            if (m_ecPropertyValue != null)
                {
                // Checked only raises CheckedChanged when it changes, so for a writable property
                // that is true this runs OnCheckedChanged and writes the same value back, raising
                // BeforeChange and AfterChange.
                this.Checked = this.GetPropertyValueBoolValue();
                }

            // The handler is attached to the whole instance, so it fires for changes to any of its
            // properties.
            m_ecPropertyValue.Instance.ECPropertyValueChanged += new ECPropertyValueChangedHandler(ECPropertyValueChanged);
            }

        public ECCheckBoxControl(IECPropertyValue ecPropertyValue)
            {
            InitializeControl(ecPropertyValue);
            }

        public string StringValue
            {
            get
                {
                return this.Checked.ToString();
                }
            set
                {
                // Convert.ToBoolean accepts "True" or "False" in any case and gives false for
                // null; any other text throws.
                this.Checked = Convert.ToBoolean(value);
                }
            }

        private Boolean GetPropertyValueBoolValue()
            {
            if (m_ecPropertyValue != null)
                {
                // The native value may be a BoolEntry wrapper or a plain boxed bool; anything else
                // reaches the unboxing cast below.
                BoolEntry boolEntry = m_ecPropertyValue.NativeValue as BoolEntry;
                if (boolEntry != null)
                    {
                    return boolEntry.Value;
                    }
                else
                    {
                    return (bool)m_ecPropertyValue.NativeValue;
                    }
                }
            return false;
            }

        private void SetPropertyValueBoolValue(Boolean value)
            {
            if (m_ecPropertyValue != null)
                {
                // The write keeps the form already stored, a new BoolEntry replacing a BoolEntry
                // and a plain bool otherwise.
                if (m_ecPropertyValue.NativeValue is BoolEntry)
                    {
                    BoolEntry boolEntry = new BoolEntry(value, false);
                    m_ecPropertyValue.NativeValue = boolEntry;
                    }
                else
                    {
                    m_ecPropertyValue.NativeValue = value;
                    }
                }
            }

        internal void SyncValue()
            {
            if (m_ecPropertyValue == null)
                {
                return;
                }

            // Pulls the model value into the check box, assigning only when the two differ.
            if (GetPropertyValueBoolValue() != this.Checked)
                {
                this.Checked = this.GetPropertyValueBoolValue();
                }
            }

        protected override void OnPaint(PaintEventArgs e)
            {
            base.OnPaint(e);
            if (this.Focused)
                {
                // The focus rectangle covers the whole client area.
                ControlPaint.DrawFocusRectangle(e.Graphics, this.ClientRectangle);
                }
            }

        protected override void OnClick(EventArgs e)
            {
            base.OnClick(e);
            // Forces a repaint after a click so the focus rectangle is redrawn.
            this.Invalidate();
            }

        protected override void OnCheckedChanged(EventArgs e)
            {
            if (m_ecPropertyValue != null && !m_ecPropertyValue.IsReadOnly)
                {
                try
                    {
                    Boolean newCheckedValue = this.Checked;
                    // Set before the write so the change event raised by SetPropertyValueBoolValue
                    // is ignored by ECPropertyValueChanged; the finally clears it even if a
                    // handler or the write throws.
                    m_updatingValue = true;
                    this.OnBeforeChange(!newCheckedValue, newCheckedValue);//old value as invert of checked
                    this.SetPropertyValueBoolValue(newCheckedValue);
                    this.OnAfterChange(!newCheckedValue, newCheckedValue);//old value as invert of checked
                    }
                finally
                    {
                    m_updatingValue = false; // reset flag
                    }
                }
            // The base call raises the public CheckedChanged event only after the property has
            // been written.
            base.OnCheckedChanged(e);
            }

        void ECPropertyValueChanged(object sender, ECPropertyValueChangedEventArgs args)
            {
            // Filters the instance-wide event down to this control's own property.
            if ((m_ecPropertyValue.Instance == args.PropertyValue.Instance) &&
                (m_ecPropertyValue.Property == args.PropertyValue.Property) &&
                !m_updatingValue) // only do something if we aren't updating the value
                {
                this.Checked = this.GetPropertyValueBoolValue();
                }
            }

        private void OnBeforeChange(object oldValue, object newValue)
            {
            if (this.BeforeChange != null)
                {
                this.BeforeChange(this, new ValueChangeEventArgs(oldValue, newValue));
                }
            }

        private void OnAfterChange(object oldValue, object newValue)
            {
            if (this.AfterChange != null)
                {
                this.AfterChange(this, new ValueChangeEventArgs(oldValue, newValue));
                }
            }

        /// <summary>
        /// Exposes the bound property value to type descriptor consumers through the explicit
        /// interface member.
        /// </summary>
        IECPropertyValue IPropertyProviderTypeDescriptorContext.PropertValue
            {
            get
                {
                return this.m_ecPropertyValue;
                }
            }
        }
    }
