using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;

using Bentley.UI.Controls.WinForms;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.Formatting;
using Bentley.EC.Controls;

namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// This control extends the <see cref="ECPropertyValueEditorControl"/>.  It provides a set of known defaults for displaying and editing ECTypes.
    /// </summary>
    /// <seealso cref="ECPropertyValueEditorControl"/>
    /// <seealso cref="ECStringDisplayControl"/>
    /// <seealso cref="ECComboEditorControl"/>
    public class ECTypeEditorControl : ECPropertyValueEditorControl
    {
        #region member variables & constructors
        bool m_skipValidation = false;
        bool m_hasStandardValues = false;
        bool m_checkedForStandardValues = false;
        int m_minWidth = 0;

        /// <summary>
        /// control constructor
        /// </summary>
        public ECTypeEditorControl() : base()
        {
        }

        /// <summary>
        /// Whether to skip validation when losing focus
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
        /// Returns the PropertyDescriptor of the provided propertyvalue
        /// Does a special case handling for hidden properties (properties without readonly attributes)
        /// </summary>
        /// <param name="propertyValue">The IECPropertyValue to provide the PropertyDescriptor for</param>
        /// <returns>The appropriate PropertyDescriptor instance that controls the provided propertyValue</returns>
        private static PropertyDescriptor GetPropertyDescriptor(IECPropertyValue propertyValue)
        {
            ECInstanceList list = new ECInstanceList();
            
            // if the property is not marked as hidden we are putting the instance into the instancelist which will be used for creating the property descriptors
            if (!ECPropertyPane.IsHidden(propertyValue.Property))
            {
                list.Add(propertyValue.Instance);
            }
            else
            {
                // we can simply use the factory to get the property descriptor
                return ECPropertyDescriptorFactory.GetPropertyDescriptor(propertyValue);
            }

            ECInstanceListSet set = new ECInstanceListSet();
            set.Add(list);

            // since we want to access the readonly property we need to build the property descriptors by providing the instancelist 
            ECMultiInstancePropertyAdapter adapter = new
                ECMultiInstancePropertyAdapter(set, null, null, "TestDialog", null);

            var descriptorforEC = adapter.GetTypeDescriptors();

            // The first type descriptor that yields a match wins. Null is returned when none does.
            foreach (ICustomTypeDescriptor typeDescriptor in descriptorforEC)
            {
                PropertyDescriptor pd = FindPropertyDescriptorInTypeDescriptor(typeDescriptor, propertyValue);

                if (pd != null)
                    return pd;
            }

            return null;
        }

        /// <summary>
        /// Goes through the available typedescriptors and finds the appropriate propertydescriptor for the provided ecpropertyvalue
        /// </summary>
        /// <param name="typeDescriptor">The list of ICustomTypeDescriptors which is used to get the appropriate property descriptor</param>
        /// <param name="propertyValue">The ecpropertyvalue to provide the appropriate propertydescriptor for the editor</param>
        /// <returns></returns>
        static private PropertyDescriptor FindPropertyDescriptorInTypeDescriptor(ICustomTypeDescriptor typeDescriptor, IECPropertyValue propertyValue)
        {
            // Split the accessstring and build a queue. Through this queue we are able to go down in the hierarchy

            Queue<String> accessQueue = new Queue<string>(propertyValue.AccessString.Split('.'));

            PropertyDescriptor pd = null;
            ICustomTypeDescriptor currentDescriptor = typeDescriptor;
            string concatenatedAccessString = string.Empty;

            while (accessQueue.Count > 0)
            {
                if (currentDescriptor == null)
                    break;

                PropertyDescriptorCollection descriptors = currentDescriptor.GetProperties();

                // The access string is rebuilt one segment at a time. For "A.B.C" the lookups are
                // "A", then "A.B", then "A.B.C". If a segment finds no descriptor, the level stays
                // the same and the next pass retries with the longer string.
                concatenatedAccessString = String.IsNullOrEmpty(concatenatedAccessString) ? accessQueue.Dequeue() : String.Join(".", concatenatedAccessString, accessQueue.Dequeue());

                if (propertyValue.Property != null)
                {
                    // check if the current property denotes an IECArrayType or if the concatenated string denotes an element of an array
                    bool stringContainsElementAccessor = System.Text.RegularExpressions.Regex.Matches(concatenatedAccessString, @"\[[a-zA-Z0-9]*\]").Count > 0;
                    // Any array-typed property, or any path through an array element, gets its
                    // descriptor from the factory instead of this walk.
                    if (propertyValue.Property.Type is IECArrayType || stringContainsElementAccessor) 
                    {
                        return ECPropertyDescriptorFactory.GetPropertyDescriptor(propertyValue);
                    }
                }

                foreach (PropertyDescriptor descriptor in descriptors)
                {
                    // try to find the "top-level" access string in the property descriptors of the current typedescriptor
                    if (new List<string>((descriptor as ECEnumerablePropertyDescriptor).GetAccessStrings()).Contains(concatenatedAccessString))
                    {
                        pd = descriptor;
                        // The walk continues into the matched value. If that value is not an
                        // ICustomTypeDescriptor, the loop stops at the null check and the last
                        // match is kept.
                        currentDescriptor = descriptor.GetValue(propertyValue) as ICustomTypeDescriptor;
                        break;
                    }
                }
            }

            // since the access strings must match we need to check the type of the property as well as the property descriptor
            // to avoid false positives
            if (pd != null)
            {
                bool typeMatches = true;
                var type = propertyValue.Property.Type as ECObjects.Lightweight.LightweightPrimitiveType;
                // Only lightweight primitive types are checked against the descriptor's CLR type.
                // Other types are accepted on the access-string match alone.
                if (type != null)
                {
                    typeMatches = (type.NativeCLRType == pd.PropertyType);
                }

                if (typeMatches)
                    return pd;
            }

            return null;
        }

        /// <summary>
        /// constructor accepting ecPropertyValue
        /// </summary>
        /// <param name="ecPropertyValue">ecPropertyValue for control</param>
        public ECTypeEditorControl(IECPropertyValue ecPropertyValue)
            : base(ecPropertyValue, GetPropertyDescriptor(ecPropertyValue))
        {
        }

        /// <summary>
        /// This method initializes all properties on the control.
        /// </summary>
        /// <param name="ecPropertyValue">The ecPropertyValue whose value the control will display.</param>
        public override void InitializeControl(IECPropertyValue ecPropertyValue)
        {
            PropertyDescriptor pd = GetPropertyDescriptor(ecPropertyValue);

            // When no descriptor is found, the base initialization is skipped and the control
            // keeps its previous state.
            if (pd != null)
            {
                base.InitializeControl(ecPropertyValue, pd);
            }
        }

        /// <summary>
        /// constructor accepting ecPropertyValue and property descriptor
        /// </summary>
        /// <param name="ecPropertyValue">ecPropertyValue for control</param>
        /// <param name="pd">Property descriptor specifying the TypeConverter</param>
        internal ECTypeEditorControl(IECPropertyValue ecPropertyValue, PropertyDescriptor pd)
            : base(ecPropertyValue, pd)
        {
        }

        /// <summary>
        /// constructor accepting ecPropertyValue, property descriptor, and existing ui control
        /// </summary>
        /// <param name="ecPropertyValue">ecPropertyValue for control</param>
        /// <param name="pd">Property descriptor specifying the TypeConverter</param>
        /// <param name="existing">An existing ECTypeEditorControl from which to copy sub controls</param>
        internal ECTypeEditorControl(IECPropertyValue ecPropertyValue, PropertyDescriptor pd, ECTypeEditorControl existing)
            : base(ecPropertyValue, pd, existing)
        {
        }
        #endregion

        [System.Security.SuppressUnmanagedCodeSecurity]
        public class NativeMethods
        {
            [System.Runtime.InteropServices.DllImport("User32.dll")]
            public static extern bool SetCaretPos(int x, int y);

            /// <summary>
            /// Two sequential ints, matching the layout of the Win32 POINT.
            /// </summary>
            public struct POINT
            {
                public int x;
                public int y;
            }

            [System.Runtime.InteropServices.DllImport("User32.dll")]
            public static extern bool GetCaretPos(ref POINT pt);
        }
        internal Point CaretPos
        {
            set
            {
                // The Win32 result is ignored. Coordinates are client coordinates of the window
                // that owns the caret.
                NativeMethods.SetCaretPos(value.X, value.Y);
            }
            get
            {
                var point = new NativeMethods.POINT();
                NativeMethods.GetCaretPos(ref point);
                return new Point(point.x, point.y);
            }
        }
        internal void SyncValue()
        {
            var prop = ((IPropertyProviderTypeDescriptorContext)this).PropertValue;
            if (prop != null)
            {
                // A null property value clears Value only when it is not already null. Value is
                // never assigned from a null property value.
                if (prop.IsNull)
                {
                    // Prohibit setting Null value to the ECTypeEditorControl.Value avoiding unexpected NullReferenceException 'Object reference not set to an instance of an object, Bentley.EC.Controls.ECPropertyValueEditorControl.ValueToString'
                    if (this.Value != null)
                    {
                        this.Value = null;
                    }
                }
                else if (prop.NativeValue != this.Value)
                {
                    this.Value = prop.NativeValue;
                }
            }
            // Text is reselected only while the control has focus.
            if (Focused)
            {
                SelectAllTextBox();
            }
        }
  
        protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
        {
            // With validation skipped, the base validation does not run and Cancel is forced
            // false, so focus can always leave.
            if (!m_skipValidation)
                base.OnValidating(e);
            else
                e.Cancel = false;
        }
       
        public override System.Windows.Forms.ContextMenu ContextMenu
        {
            get { return base.ContextMenu; }
            set 
            { 
                base.ContextMenu = value;
                // Only children present when the menu is set receive it. Controls added later keep
                // their own ContextMenu.
                foreach(Control control in Controls)
                {
                    control.ContextMenu = value;
                }
            }
        }

        //needed for our own ECValueEditors.
        public override string GetValueAsText(object value)
        {
            // Only a non-null value goes through ConvertToString, and only when a converter exists
            // that can produce a string. All other values use the base formatting.
            if (value != null)
            {
                Type stringType = typeof(string);

                // Need to call ConvertToString() so that Time instances are returned properly
                if (null != this.Converter &&
                    this.Converter.CanConvertTo(this, stringType))
                    return this.ConvertToString(value);
            }

            return base.GetValueAsText(value);
        }

        /// <summary>
        /// Get the preferred size of this control given a <see cref="Size"/> to propose for the size.
        /// This will ensure that there is always enough room to show values in 'SELECT' mode,
        /// even if it means the drop down will extend past the right border of our control.
        /// This will allow dialogs that use flexible anchoring to anchor themselves to a specific Width.
        /// </summary>
        /// <param name="proposedSize">Proposed size.x</param>
        /// <returns>Resulting preferred size</returns>
        public override Size GetPreferredSize(Size proposedSize)
        {
            // CLAMP WIDTH TO DEFAULT MINIMUM SIZE.  DEFAULT MINIMUM SIZE REQUIRES GRAPHICS OBJECT, WHICH IS NOT AVAILABLE HERE.
            Size prefSize = base.GetPreferredSize(proposedSize);
            // The width never drops below DefaultMinimumSize, which includes the measured
            // standard-value width. The height is taken unchanged from the base.
            return new Size(Math.Max(DefaultMinimumSize.Width, prefSize.Width), prefSize.Height);
        }

        /// <summary>
        /// Get the preferred size of the control given a <see cref="Size"/> to propose for size.  This version requires a graphics object to use to calculate the size.
        /// </summary>
        /// <param name="proposedSize">proposed size</param>
        /// <param name="g">graphics object</param>
        /// <returns>return preferred size</returns>
        public Size GetPreferredSize(Size proposedSize, Graphics g)
        {
            base.GetPreferredSize(proposedSize);
            // m_minWidth must be set before the call below, because DefaultMinimumSize reads it to
            // clamp the width.
            m_minWidth = CalculateMinWidthOfECTypeEditor(g, this.Font, this.Converter, this.Width, StringValue);
            return GetPreferredSize(proposedSize);
        }

        /// <summary>
        /// Overrides the default control minSize.  This will force the control to claim at a minimum enough width to show values in 'SELECT' mode.
        /// </summary>
        protected override Size DefaultMinimumSize
        {
            get
            {
                Size minSize = base.DefaultMinimumSize;
                // m_minWidth stays 0 until the handle is created or the Graphics overload runs.
                // Until then only the base minimum applies.
                return new Size(Math.Max(m_minWidth, minSize.Width), minSize.Height);
            }
        }

        /// <summary>
        /// Overrides Windows Forms OnHandle created method to force the minWidth to be calculated.  Before this, the minWidth defaults to 0.
        /// </summary>
        /// <param name="e">Windows Forms Event Args</param>
        protected override void OnHandleCreated(EventArgs e)
        {
            Graphics g = CreateGraphics();
            // Measured before base.OnHandleCreated raises HandleCreated, so handlers of that event
            // already see the computed minimum.
            m_minWidth = CalculateMinWidthOfECTypeEditor(g, this.Font, this.Converter, this.Width);
            base.OnHandleCreated(e);
        }
        
        /// <summary>
        /// Calculates the Maximum size we need to display all the standard values provided by a type converter.  This will return greater than or equal to defaultWidth.
        /// </summary>
        /// <param name="g">Graphics object for calculating measurments</param>
        /// <param name="font">Font to use for calculating measurements</param>
        /// <param name="converter">This parameter is usually queried from "this.Converter", but you can also specify another converter e.g. 'ECSchemaUIMetaData.TypeConverter' of an ECProperty for some of the derived classes</param>
        /// <param name="defaultWidth">Default width we will claum if there are values that are smaller than this value</param>
        /// <returns></returns>
        public static int CalculateMinWidthOfECTypeEditor(Graphics g, Font font, TypeConverter converter, int defaultWidth)
        {
            double width = 0;
            if (null != converter && converter.GetStandardValuesSupported())
                foreach (object value in converter.GetStandardValues())
                {
                    SizeF sz = g.MeasureString(converter.ConvertToString(value), font);
                    width = Math.Max(width, sz.Width);
                }
            // Each standard value is converted to a string by the converter before measuring.
            // Example: widest value 83.2 px with a 17 px scrollbar gives
            // ceil 84 + 17 = 101, then at least defaultWidth.
            return Math.Max(Convert.ToInt32(Math.Ceiling(width)) + SystemInformation.VerticalScrollBarWidth, defaultWidth);
        }

        /// <summary>
        /// Calculates the Maximum size we need to display all the standard values provided by a type converter.  This will return greater than or equal to defaultWidth.
        /// </summary>
        /// <param name="g">Graphics object for calculating measurments</param>
        /// <param name="font">Font to use for calculating measurements</param>
        /// <param name="converter">converter to use to look up standard values</param>
        /// <param name="defaultWidth">Default width we will claum if there are values that are smaller than this value</param>
        /// <param name="defaultString">A string that should also be considered when calculating the minWidthOfECTypeEditor. For non string editors this will be the format string the user picks</param>
        /// <returns>int</returns>
        public static int CalculateMinWidthOfECTypeEditor(Graphics g, Font font, TypeConverter converter, int defaultWidth, string defaultString)
        {
            double width = 0;
            SizeF sz = g.MeasureString(defaultString, font);
            width = Math.Max (width, sz.Width);
            // The measured defaultString width plus the scrollbar width becomes the floor for the
            // standard-value measurement. Example: 40.5 px gives 41 + 17 = 58.
            return CalculateMinWidthOfECTypeEditor(g, font, converter, Convert.ToInt32(Math.Ceiling(width)) + SystemInformation.VerticalScrollBarWidth);
        }

        /// <summary>
        /// get converter standard values supported
        /// </summary>
        bool HasStandardValues
        {
            get
            {
                if (!m_checkedForStandardValues)
                {
                    // The converter is queried only on the first read. A later change of Converter
                    // does not update the cached answer.
                    m_checkedForStandardValues = true;
                    m_hasStandardValues = Converter != null && Converter.GetStandardValuesSupported(this);
                }
                return m_hasStandardValues;
            }
        }

        /// <summary>
        /// 'remap' OnKeyUp/OnKeyDown to handle the standard bumping up and down through the valid standard values
        /// </summary>
        /// <param name="e">event args</param>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            // Alt+Up/Down and all other keys reach the base handler. Plain Up/Down are consumed
            // here only when standard values exist.
            if (!e.Alt && HasStandardValues)
            if (e.KeyCode == Keys.Down || e.KeyCode == Keys.Up)
            {
                SelectStandardValue(e.KeyCode == Keys.Down);
                e.Handled = true;
                return;
            }
                base.OnKeyDown(e);
        }

        /// <summary>
        /// get the standard values from the converter.
        /// </summary>
        /// <returns>object[]</returns>
        object[] GetStandardValues()
        {
            object[] values = null;
            TypeConverter converter = Converter;
            // Returns null when the converter reports no standard values.
            if (converter.GetStandardValuesSupported())
            {
                TypeConverter.StandardValuesCollection data = converter.GetStandardValues(this);
                values = new object[data.Count];
                data.CopyTo(values, 0);
            }
            return values;
        }

        /// <summary>
        /// Emulate user hitting Enter while editing comboenum editor control 
        /// </summary>
        /// <param name="value">New text value</param>
        private void ValidateValue(object value)
        {
            // Assigns through base.Value, as entering a value would.
            base.Value = value;
        }

        /// <summary>
        /// select the next/previous valid standard value or loop around. 
        /// </summary>
        /// <param name="next">true next, false previous</param>
        void SelectStandardValue(bool next)
        {
            if (!HasStandardValues)
                return;
            object[] values = GetStandardValues();
            // If Text matches no standard value, Down (next) selects the last value and Up selects
            // the first. With values A, B, C: Text "C" and Down wraps to A, Text "A" and Up wraps
            // to C, Text "B" and Down gives C.
            int i = next ? values.Length - 1 : 0;
            for (int j = 0; j < values.Length; j++)
                if (values[j].Equals(Text))
                {
                    if (next)
                    {
                        if (j == values.Length - 1) { i = 0; break; } // wrapping 
                        i = j + 1;
                        break;
                    }
                    if (j == 0) { i = values.Length - 1; break; } // wrapping 
                    i = j - 1;
                    break;
                }
            // With an empty standard-value list, i starts at -1 for next or 0 for previous, both
            // out of range, so nothing is selected.
            if (0 > i || values.Length <= i)
                return;
            ValidateValue(values[i]);
            SelectTextBox();
        }

        internal TypeConverter TypeConverter
        {
            get
            {
                return this.Converter;
            }
        }
    }
}
