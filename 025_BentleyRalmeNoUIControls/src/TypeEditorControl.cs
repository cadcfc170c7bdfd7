/*
 * Provides a property-grid value editor that edits one property through a PropertyDescriptor and
 * writes user edits back to it only when the new value actually differs from the stored one.
 * Properties whose type implements ICustomTypeDescriptor are routed through a nested descriptor.
 * That descriptor also acts as the converter context and forwards service requests to the control.
 * Where the converter offers standard values, the Up and Down keys and the mouse wheel cycle
 * through them, and the control widens itself to fit the widest one. Drop-down editors appear in a
 * resizable form placed under or above the control, and the call blocks while it pumps messages
 * until the form hides.
 */
namespace Bentley.RalmeNo.UI.Controls
    {
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Windows.Forms.Design;

    using IECPropertyValue = Bentley.ECObjects.Instance.IECPropertyValue;
    using ECEnumerablePropertyDescriptor = Bentley.ECObjects.UI.ECEnumerablePropertyDescriptor;

    /// <summary>
    ///   This class provides a type editor for propertyGrid controls.
    /// </summary>
    /// <seealso cref="System.Windows.Forms.UserControl"/>
    public class TypeEditorControl : Bentley.UI.Controls.WinForms.TypeEditorControl
        {
        #region Member variables

        /// <summary>
        ///   Indicates whether the control should skip the validation step.
        /// </summary>
        private bool m_skipValidation;

        /// <summary>
        /// Set while the Value setter is writing to the descriptor, so that a nested set caused by
        /// that write only stores the value and does not write again.
        /// </summary>
        private bool m_updatingValue;

        /// <summary>
        /// Set only during the constructor that copies another control, so that values assigned
        /// while initializing are stored without being pushed into the descriptor.
        /// </summary>
        private bool m_initializingValue;

        /// <summary>
        /// Minimum width in pixels computed from the widest standard value; DefaultMinimumSize
        /// never reports a width below it.
        /// </summary>
        private int m_minWidth;

        /// <summary>
        /// Cached result of the standard-values check; only meaningful once
        /// m_checkedForStandardValues is true.
        /// </summary>
        private bool m_hasStandardValues;

        private bool m_checkedForStandardValues;

        #endregion

        #region Constructor

        /// <summary>
        ///   Initializes a new instance of the TypeEditorControl class.
        /// </summary>
        public TypeEditorControl()
            {
            }

        /// <summary>
        /// Builds a standalone editor for the descriptor with the given starting value; unlike the
        /// copying constructor, it does not suppress write-back during initialization.
        /// </summary>
        public TypeEditorControl(PropertyDescriptor propertyDescriptor, object defaultValue)
            {
            TrueInitializeControl(propertyDescriptor, defaultValue);
            }

        /// <summary>
        /// Creates an editor for another descriptor that starts from the existing control's current
        /// value and shares its TypeEditorService.
        /// </summary>
        internal TypeEditorControl(PropertyDescriptor propertyDescriptor, TypeEditorControl existing) : this (propertyDescriptor, existing.Value, existing)
            {
            }

        /// <summary>
        /// Reuses the existing control's editor service and wraps initialization in
        /// m_initializingValue, so the Value setter does not write the default value back into the
        /// descriptor; the finally block clears the flag even if initialization throws.
        /// </summary>
        internal TypeEditorControl(PropertyDescriptor propertyDescriptor, object defaultValue, TypeEditorControl existing) : base (existing.TypeEditorService)
            {
            m_initializingValue = true;
            try
                {
                TrueInitializeControl (propertyDescriptor, defaultValue);
                }
            finally
                {
                m_initializingValue = false;
                }
            }

        /// <summary>
        /// Common setup for both initializing constructors: it wraps the descriptor when needed,
        /// names the control and its text box, and then runs the base initialization with the
        /// possibly wrapped descriptor.
        /// </summary>
        private void TrueInitializeControl (PropertyDescriptor propertyDescriptor, object defaultValue)
            {
            // Types that supply their own type description are edited through
            // StructPropertyDescriptor, which redirects matching values straight into the first
            // property value.
            if (typeof(ICustomTypeDescriptor).IsAssignableFrom (propertyDescriptor.PropertyType))
                {
                propertyDescriptor = new StructPropertyDescriptor (propertyDescriptor as ECEnumerablePropertyDescriptor, this);
                }

            // Names follow Category::Name, so a property "Length" in category "General" gives
            // "General::Length" for the control and "General::Length::Text" for its text box.
            this.Name = propertyDescriptor.Category + "::" + propertyDescriptor.Name;
            this.TextBox.Name = propertyDescriptor.Category + "::" + propertyDescriptor.Name + "::Text";

            this.InitializeControl (propertyDescriptor, defaultValue);
            }
        #endregion
        #region Public Properties
        /// <summary>
        ///   Gets the PropertyDescriptor associated with the control.
        /// </summary>
        public PropertyDescriptor WrappedPropertyDescriptor
            {
            // Returns the descriptor that the StructPropertyDescriptor wraps, so callers see the
            // descriptor passed in rather than the internal wrapper.
            get
                {
                PropertyDescriptor propertyDescriptor = PropertyDescriptor;
                if (propertyDescriptor as StructPropertyDescriptor != null)
                    {
                    propertyDescriptor = ((StructPropertyDescriptor)PropertyDescriptor).WrappedPropertyDescriptor;
                    }
                return propertyDescriptor;
                }
            }

        /// <summary>
        ///   Gets or sets a value indicating whether the control should skip validation. If
        ///   true, then validation is skipped, otherwise the normal validation checks for
        ///   error occurs.
        /// </summary>
        public bool SkipValidation
            {
            get
                {
                return m_skipValidation;
                }
            set
                {
                m_skipValidation = value;
                }
            }

        /// <summary>
        /// Reads and moves the system caret through the native GetCaretPos and SetCaretPos calls,
        /// converting between the native POINT and a System.Drawing.Point.
        /// </summary>
        internal System.Drawing.Point CaretPos
            {
            get
                {
                NativeMethods.POINT rect = new NativeMethods.POINT();
                NativeMethods.GetCaretPos(ref rect);
                return new System.Drawing.Point(rect.x, rect.y);
                }
            set
                {
                NativeMethods.SetCaretPos(value.X, value.Y);
                }
            }

        #endregion Public Properties

        #region EndEditorService

        /// <summary>
        /// Supplies the derived editor service, so drop-down editors use the resizable,
        /// self-pumping form defined below.
        /// </summary>
        protected override EditorService GetEditorService()
            {
            return new EditorServiceEx(this);
            }

        #endregion EndEditorService

        #region PropertyGrid ValueEditor

        /// <summary>
        ///   Handles the Validating event as a check to see if the user wants to ignore the
        ///   validation step.
        /// </summary>
        /// <param name="e">Cancel event arg.</param>
        protected override void OnValidating(CancelEventArgs e)
            {
            if (!m_skipValidation)
                {
                base.OnValidating(e);
                }
            else
                {
                // Clearing Cancel lets focus leave the control even if an earlier handler had set
                // it.
                e.Cancel = false;
                }
            }

        public override ContextMenu ContextMenu
            {
            get
                {
                return base.ContextMenu;
                }
            // The menu is copied to direct child controls only, so a right-click on the inner text
            // box shows the same menu as the control itself.
            set
                {
                base.ContextMenu = value;

                foreach (Control control in Controls)
                    {
                    control.ContextMenu = value;
                    }
                }
            }

        /// <summary>
        /// When the current descriptor is a StructPropertyDescriptor, it serves as the converter
        /// context, so converters receive its service forwarding rather than the base context.
        /// </summary>
        protected override ITypeDescriptorContext Context
            {
            get
                {
                ITypeDescriptorContext context = PropertyDescriptor as ITypeDescriptorContext;
                if (null != context)
                    {
                    return context;
                    }
                return base.Context;
                }
            }

        /// <summary>
        /// A null value is turned into text by the converter when it can convert to string, which
        /// lets the converter choose the display for "no value"; non-null values use the base
        /// formatting.
        /// </summary>
        public override string GetValueAsText(object value)
            {
            if (null == value && null != Converter && Converter.CanConvertTo(this, typeof(string)))
                {
                return Converter.ConvertToString(this, value);
                }
            return base.GetValueAsText(value);
            }

        /// <summary>
        /// Round-trips the value through the control's string conversion; assigning a string goes
        /// through the full Value setter, including write-back to the descriptor.
        /// </summary>
        public string StringValue { get { return ConvertToString(Value); } set { Value = ConvertFromString(value); } }

        public override object Value 
            { 
            get
                {
                return base.Value;
                }
            // Write-back rules: a missing current value (null or the VariesString marker) is
            // replaced only by a non-empty value that is not VariesString; comparable values of
            // the same type are written only if they compare unequal; anything else is always
            // written. For example, with a stored int 5, setting 5 writes nothing, while setting 6
            // calls SetValue.
            set
                {
                // If we are initializing, we're obviously not really updating the value yet.
                if (m_initializingValue || null == PropertyDescriptor)
                    base.Value = value;
                else if (!m_updatingValue)
                    {
                    // The guard is set before the base value is stored, so any nested assignment
                    // raised by the descriptor write is ignored instead of recursing.
                    m_updatingValue = true;

                    try
                        {
                        base.Value = value;
                        if (null != PropertyDescriptor && !PropertyDescriptor.IsReadOnly)
                            {
                            // Reads the current stored value with a null component, the same
                            // component that SetValue is given below.
                            object oldValue = PropertyDescriptor.GetValue (null);
                            if (null != oldValue && oldValue.GetType() == typeof(string) && (string)oldValue == Bentley.RalmeNo.Formatting.ECHelper.VariesString)
                                oldValue = null;

                            if (null == oldValue)
                                {
                                if (null != Value && StringValue != null && StringValue.Length != 0 && Value as string != Bentley.RalmeNo.Formatting.ECHelper.VariesString)
                                    PropertyDescriptor.SetValue (null, Value);
                                }
                            else if (null != Value && Value.GetType() == oldValue.GetType() && Value is IComparable)
                                {
                                // Comparer.Default is used only when both values share a type and
                                // implement IComparable, so the comparison cannot mix types.
                                if (0 != Comparer.Default.Compare (Value, oldValue))
                                    PropertyDescriptor.SetValue (null, Value);
                                }
                            else 
                                {
                                PropertyDescriptor.SetValue (null, Value);
                                }
                            }
                        }
                    finally
                        {
                        m_updatingValue = false;
                        }
                    }
                }
            }

        /// <summary>
        /// Keeps the preferred height but never reports a width below DefaultMinimumSize, which
        /// already includes the standard-value width.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize)
            {
            Size preferred = base.GetPreferredSize (proposedSize);
            return new Size (Math.Max (DefaultMinimumSize.Width, preferred.Width), preferred.Height);
            }

        /// <summary>
        /// Recomputes the standard-value width with the supplied Graphics before delegating, so the
        /// returned width reflects the current font and converter.
        /// </summary>
        public Size GetPreferredSize (Size proposedSize, Graphics g)
            {
            Size preferred = base.GetPreferredSize (proposedSize);

            m_minWidth = CalculateMinWidthOfTypeEditor (g, Font, Converter, Width);
            return GetPreferredSize (proposedSize);
            }

        /// <summary>
        /// Raises the base minimum width to m_minWidth; the height stays the base value.
        /// </summary>
        protected override Size DefaultMinimumSize
            {
            get
                {
                Size minSize = base.DefaultMinimumSize;

                return new Size (Math.Max (m_minWidth, minSize.Width), minSize.Height);
                }
            }

        /// <summary>
        /// The width is measured once the window handle exists, because CreateGraphics needs a
        /// handle.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
            {
            Graphics g = CreateGraphics();

            m_minWidth = CalculateMinWidthOfTypeEditor (g, Font, Converter, Width);
            base.OnHandleCreated(e);
            }

        /// <summary>
        /// Returns the widest standard value's text width, rounded up, plus the vertical scroll bar
        /// width, or defaultWidth if that is larger. For example, texts 41.3 and 57.6 pixels wide
        /// give 58; with a 17-pixel scroll bar that makes 75, which wins over a default of 60.
        /// Without standard values the result is at least defaultWidth.
        /// </summary>
        public static int CalculateMinWidthOfTypeEditor (Graphics g, Font font, TypeConverter converter, int defaultWidth)
            {
            double width = 0;
            if (null != converter && converter.GetStandardValuesSupported())
                {
                foreach (object val in converter.GetStandardValues())
                    {
                    string stringVal = converter.ConvertToString (val);
                    SizeF stringSize = g.MeasureString (stringVal, font);
                    width = Math.Max (width, stringSize.Width);
                    }
                }
            
            return Math.Max (Convert.ToInt32 (Math.Ceiling (width)) + SystemInformation.VerticalScrollBarWidth, defaultWidth);
            }

        #region Key Handling
        /// <summary>
        /// Asks the converter once, using this control as context, and caches the answer for the
        /// life of the control; later changes to the converter are not rechecked.
        /// </summary>
        private bool HasStandardValues
            {
            get
                {
                if (!m_checkedForStandardValues)
                    {
                    m_checkedForStandardValues = true;
                    m_hasStandardValues = (this.Converter != null && this.Converter.GetStandardValuesSupported (this));
                    }

                return m_hasStandardValues;
                }
            }

        /// <summary>
        /// Without Alt, Up and Down cycle through standard values and the key is consumed; Alt+Down
        /// and all other keys go to the base handling.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
            {
            if (!e.Alt && HasStandardValues)
                {
                if (e.KeyCode == Keys.Down || e.KeyCode == Keys.Up)
                    {
                    SelectStandardValue(e.KeyCode == Keys.Down);
                    e.Handled = true;
                    return;
                    }
                }

            base.OnKeyDown (e);
            }

        /// <summary>
        /// Wheel cycling needs the text box focused and the control editable; a positive delta
        /// (wheel up) moves to the next value.
        /// </summary>
        protected override void OnMouseWheel(MouseEventArgs e)
            {
            if (TextBox.Focused && !ReadOnly && HasStandardValues)
                {
                SelectStandardValue (e.Delta > 0);
                }
            }

        /// <summary>
        /// Returns the converter's standard values as an array, using this control as context when
        /// fetching them, or null if the converter reports no support without a context.
        /// </summary>
        private object[] GetStandardValues()
            {
            object[] standardValues = null;
            TypeConverter converter = Converter;

            if (converter.GetStandardValuesSupported())
                {
                TypeConverter.StandardValuesCollection standardValuesCollection = converter.GetStandardValues(this);
                standardValues = new object[standardValuesCollection.Count];
                standardValuesCollection.CopyTo(standardValues, 0);
                }
            return standardValues;
            }

        /// <summary>
        /// Assigning through Value runs the same write-back rules as a user edit.
        /// </summary>
        private void ValidateValue(object value)
            {
            Value = value;
            }

        /// <summary>
        /// Finds the standard value whose display text equals the current text and steps to its
        /// neighbour, wrapping at both ends. With values A, B, C and text "C", next selects A; with
        /// text "A", previous selects C. If no value matches, next selects the last value and
        /// previous selects the first.
        /// </summary>
        private void SelectStandardValue(bool next)
            {
            // make sure this is only getting called if the converter returns true for a call to
            // GetStandardValuesSupported
            if (!HasStandardValues)
                return;

            // get the underlying standard values collection
            TypeConverter converter = Converter;
            object[] values = GetStandardValues();

            if (values.Length == 0L)
                return;

            int index = next ? (values.Length - 1) : 0;
            for (int i = 0; i < values.Length; i++)
                {
                // The match compares the display text of each standard value with the displayed
                // text.
                if (GetValueAsText(values[i]) == this.Text)
                    {
                    if (next)
                        index = (i == values.Length - 1) ? 0 : i + 1;
                    else
                        index = (i == 0) ? values.Length - 1 : i - 1;
                    break;
                    }
                }

            // The chosen value is assigned before the text box is selected, so the selection
            // covers the newly displayed text.
            ValidateValue (values[index]);

            this.SelectTextBox();
            }
        #endregion Key Handling

        #endregion PropertyGrid ValueEditor

        #region Public Properties
        /// <summary>
        /// Internal access to the converter that standard-value lookup and width measurement rely
        /// on.
        /// </summary>
        internal TypeConverter TypeConverter
            {
            get { return Converter; }
            }
        #endregion Public Properties

        /// <summary>
        /// Descriptor wrapper that forwards nearly every member to an enumerable descriptor. It
        /// keeps the first property value that descriptor yields so that SetValue can store
        /// matching values there directly. It also serves as the type-descriptor context, with
        /// service requests going to the provider given at construction.
        /// </summary>
        private class StructPropertyDescriptor : System.ComponentModel.PropertyDescriptor, System.ComponentModel.ITypeDescriptorContext, IServiceProvider
            {
            private ECEnumerablePropertyDescriptor              m_propertyDescriptor;
            private IECPropertyValue                            m_propValue;
            private IServiceProvider                            m_serviceProvider;

            /// <summary>
            /// Only the first IECPropertyValue from the enumeration is kept; any further values are
            /// ignored by this wrapper.
            /// </summary>
            public StructPropertyDescriptor(ECEnumerablePropertyDescriptor propertyDescriptor, IServiceProvider serviceProvider) : base (propertyDescriptor)
                {
                m_serviceProvider = serviceProvider;
                m_propertyDescriptor = propertyDescriptor;
                foreach (IECPropertyValue prop in propertyDescriptor)
                    {
                    m_propValue = prop;
                    break;
                    }
                }
            /// <summary>
            /// The setter replaces only the descriptor that calls are forwarded to; m_propValue
            /// still refers to the value taken in the constructor.
            /// </summary>
            public ECEnumerablePropertyDescriptor WrappedPropertyDescriptor
                {
                get { return m_propertyDescriptor; }
                set { m_propertyDescriptor = value; }
                }

            #region PropertyDescriptor Overrides
            public override bool CanResetValue(object component)
                {
                return m_propertyDescriptor.CanResetValue (component);
                }

            public override Type ComponentType
                {
                get
                    {
                    return m_propertyDescriptor.ComponentType;
                    }
                }

            public override object GetValue(object component)
                {
                return m_propertyDescriptor.GetValue (component);
                }

            public override bool IsReadOnly
                {
                get
                    {
                    return m_propertyDescriptor.IsReadOnly;
                    }
                }

            public override Type PropertyType
                {
                get
                    {
                    return m_propertyDescriptor.PropertyType;
                    }
                }

            public override void ResetValue(object component)
                {
                m_propertyDescriptor.ResetValue(component);
                }

            public override void SetValue(object component, object value)
                {
                // A value whose type matches the generic type, or a provider handle whose
                // ProviderType matches, is stored straight into the first property value. It is
                // skipped when it equals the current NativeValue. Every other value goes to the
                // wrapped descriptor. A null value always goes to the wrapped descriptor.
                var genTypeProvider = m_propValue.Type as Bentley.RalmeNo.Objects.IGenericTypeProvider;
                var providerHandle = value as Bentley.RalmeNo.Formatting.IValueProviderHandle;
                if (null != genTypeProvider)
                    {
                    if ((null != value && genTypeProvider.GenericType == value.GetType()) ||
                        (null != providerHandle && genTypeProvider.GenericType == providerHandle.ProviderType))
                        {
                        // The equality check avoids setting NativeValue again when it already
                        // holds this value.
                        if (!object.Equals(m_propValue.NativeValue, value))
                            m_propValue.NativeValue = value;
                        return;
                        }
                    // Fall through to the default case.
                    }

                // Values of other types, and every value when the property type is not a generic
                // type provider, are set through the wrapped descriptor.
                m_propertyDescriptor.SetValue(component, value);
                }

            public override bool ShouldSerializeValue(object component)
                {
                return m_propertyDescriptor.ShouldSerializeValue(component);
                }
            #endregion

            #region ITypeDescriptorContext Members

            /// <summary>
            /// The context exposes no container and no instance; only the descriptor and services
            /// carry information to converters.
            /// </summary>
            IContainer ITypeDescriptorContext.Container
                {
                get { return null; }
                }

            object ITypeDescriptorContext.Instance
                {
                get { return null; }
                }

            void ITypeDescriptorContext.OnComponentChanged()
                {
                }

            /// <summary>
            /// Reports false to callers that ask before a change; nothing is done here.
            /// </summary>
            bool ITypeDescriptorContext.OnComponentChanging()
                {
                return false;
                }

            /// <summary>
            /// Gives converters the wrapped enumerable descriptor rather than this wrapper.
            /// </summary>
            PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor
                {
                get { return m_propertyDescriptor; }
                }

            #endregion

            #region IServiceProvider Members

            /// <summary>
            /// Every service request is answered by the provider given at construction, which is
            /// the owning control.
            /// </summary>
            object IServiceProvider.GetService(Type serviceType)
                {
                return m_serviceProvider.GetService(serviceType);
                }
            #endregion
            }

        /// <summary>
        /// Editor service that shows drop-down editors in a resizable DropDownFormEx and keeps
        /// DropDownControl blocking until that form is hidden.
        /// </summary>
        protected class EditorServiceEx : Bentley.UI.Controls.WinForms.TypeEditorControl.EditorService, IWindowsFormsEditorService
            {
            #region IWindowsFormsEditorService implementation

            /// <summary>
            /// Holds the most recent drop-down form, so CloseDropDown and HideForm can close it.
            /// </summary>
            private DropDownFormEx m_dropDownForm;

            public EditorServiceEx(TypeEditorControl parent) : base (parent)
                {
                }

            /// <summary>
            /// Places the form with its right edge at the control's right edge, one pixel below it,
            /// and clamps X into the screen's working area. If the form would pass the bottom of
            /// the working area, it is moved above the control. For example, with the control's
            /// bottom at screen Y 900, the form starts at 901; a 300-pixel form on a screen ending
            /// at 1000 flips to 901 − 300 − control height − 1.
            /// </summary>
            public override void DropDownControl(Control control)
                {
                m_dropDownForm = new DropDownFormEx (control);
                m_dropDownForm.Resizable = true;

                Rectangle bounds = Parent.Bounds;
                Size formSize = m_dropDownForm.Size;
                Point pos = new Point (bounds.Right - formSize.Width, bounds.Bottom + 1);
                // Bounds are relative to the control's parent, so the point is converted to screen
                // coordinates through that parent.
                pos = Parent.Parent.PointToScreen (pos);
                Rectangle workingArea = Screen.FromControl (Parent).WorkingArea;
                pos.X = Math.Min (workingArea.Right - formSize.Width, Math.Max (workingArea.X, pos.X));

                if (formSize.Height + pos.Y + Parent.TextBox.Height > workingArea.Bottom)
                    pos.Y = pos.Y - formSize.Height - bounds.Height - 1;

                m_dropDownForm.SetBounds (pos.X, pos.Y,
                    formSize.Width, formSize.Height);

                // Windows Bug: http://support.microsoft.com/?kbid=125686 (BLAH!)
                // so, we have to pump ourselves
                m_dropDownForm.Show (Parent, new Point (0, Parent.Height), ToolStripDropDownDirection.Right);
                // Processes pending messages and then waits up to 250 ms for more, until the form
                // is hidden, so the caller gets the edited value only after the drop-down closes.
                while (m_dropDownForm.Visible)
                    {
                    Application.DoEvents();
                    Bentley.UI.Controls.WinForms.User32.MsgWaitForMultipleObjects (0, IntPtr.Zero, true, 250, 255);
                    }
                }

            /// <summary>
            /// Re-entrancy guard: closing the form can lead back into CloseDropDown, and the flag
            /// makes that nested call return at once.
            /// </summary>
            private bool m_closingDropDown;

            public override void CloseDropDown()
                {
                if (m_closingDropDown)
                    return;

                try
                    {
                    m_closingDropDown = true;
                    if (m_dropDownForm != null && m_dropDownForm.Visible)
                        {
                        m_dropDownForm.Close();
                        // Focus goes back to the text box only when it is visible, so keyboard
                        // input continues in the editor after the drop-down closes.
                        if (Parent.TextBox.Visible)
                            {
                            Parent.TextBox.Focus();
                            }
                        }
                    }
                finally
                    {
                    m_closingDropDown = false;
                    }
                }

            /// <summary>
            /// Closes a visible drop-down without returning focus and without the re-entrancy
            /// guard.
            /// </summary>
            public override void HideForm()
                {
                if (m_dropDownForm != null && m_dropDownForm.Visible)
                    m_dropDownForm.Close();
                }
            #endregion
            }
        }
    }
