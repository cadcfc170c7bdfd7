/*
 * Two property-grid type converters that show the values of an ECObjects property as display
 * strings taken from custom attributes on that property. The standard-values converter reads the
 * "StandardValues" attribute, whose "ValueMap" array holds structs pairing a "Value" with a
 * "DisplayString". It uses this map to convert in both directions and to fill the drop-down list,
 * and reads "MustBeFromList" to decide whether free text is allowed. The boolean converter reads
 * "TrueString" and "FalseString" from a "BooleanDisplay" attribute. Each converter finds its
 * attribute through the context's property descriptor and keeps the first one found; without it,
 * it falls back to the base converter or returns null.
 */
using System;
using System.Collections;
using System.ComponentModel;
using Bentley.ECObjects.Instance;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using System.Globalization;

namespace Bentley.RalmeNo.UI.Controls
    {
    internal class ECStandardValuesTypeConverter : Bentley.ECObjects.UI.ECBaseStandardValuesTypeConverter
        {
        /// <summary>
        /// Cached attribute instance. It stays null until a lookup succeeds, and from then on it is
        /// returned for every call whatever context is passed.
        /// </summary>
        private IECInstance m_standardValuesCustomAttributes;

        public ECStandardValuesTypeConverter()
            {
            m_standardValuesCustomAttributes = null;
            }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
            // Only conversion to string goes through the value map; other destination types, and
            // values with no matching entry, go to the base converter.
            if (destinationType == typeof(string))
                {
                if (null == value)
                    return null;

                IECArrayValue standardValues = this.GetStandardValuesArray(context);
                if (null != standardValues)
                    {
                    foreach (IECStructValue structValue in standardValues)
                        {
                        // Matching uses object.Equals, so a boxed int 1 does not match a stored
                        // long 1, and the first equal entry wins: with entries (1,"Low") and
                        // (1,"One"), the value 1 shows as "Low".
                        if (value.Equals(structValue["Value"].NativeValue))
                            return structValue["DisplayString"].StringValue;
                        }
                    }
                }

            return base.ConvertTo(context, culture, value, destinationType);
            }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            if (null == value)
                return null;

            // Only string input is mapped back, by exact case-sensitive comparison with
            // DisplayString, so "low" does not find "Low" and is handed to the base converter.
            if (value.GetType() == typeof(string))
                {
                IECArrayValue standardValues = this.GetStandardValuesArray(context);
                string input = (string)value;

                if (null != standardValues)
                    {
                    foreach (IECStructValue structValue in standardValues)
                        {
                        if (input.Equals(structValue["DisplayString"].StringValue))
                            return structValue["Value"].NativeValue;
                        }
                    }
                }

            return base.ConvertFrom(context, culture, value);
            }

        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
            {
            // Returns null rather than an empty collection when the property has no StandardValues
            // attribute; otherwise the list keeps the ValueMap order.
            IECArrayValue standardValues = this.GetStandardValuesArray(context);
            if (null == standardValues)
                return null;

            ArrayList displayStrings = new ArrayList();

            foreach (IECStructValue structValue in standardValues)
                displayStrings.Add(structValue["DisplayString"].StringValue);

            return new TypeConverter.StandardValuesCollection(displayStrings);
            }

        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
            {
            IECInstance standardValuesCAInstance = this.GetStandardValuesCustomAttributes(context);

            if (null != standardValuesCAInstance)
                {
                IECPropertyValue mustBeFrom = standardValuesCAInstance["MustBeFromList"];

                // A missing MustBeFromList entry falls through to false, a present but null value
                // counts as true, and otherwise the stored boolean decides.
                if( null != mustBeFrom)
                    return mustBeFrom.IsNull ? true : (bool)mustBeFrom.NativeValue;
                }

            return false;
            }


        private IECArrayValue GetStandardValuesArray(ITypeDescriptorContext context)
            {
            // The ValueMap entry is cast straight to an array value, so it must be an array
            // property of the attribute.
            IECInstance standardValuesCAInstance = this.GetStandardValuesCustomAttributes(context);

            if (null != standardValuesCAInstance)
                return (IECArrayValue)standardValuesCAInstance["ValueMap"];

            return null;
            }

        /// <summary>
        /// Walks from the context to its descriptor, which only qualifies if it is an ECObjects
        /// property descriptor, then to the EC property and its "StandardValues" attribute. A null
        /// at any step returns null without caching, so the next call tries again.
        /// </summary>
        private IECInstance GetStandardValuesCustomAttributes(ITypeDescriptorContext context)
            {
            if (null != m_standardValuesCustomAttributes)
                return m_standardValuesCustomAttributes;

            if (null != context)
                {
                IECPropertyPropertyDescriptor pd = context.PropertyDescriptor as IECPropertyPropertyDescriptor;

                if (null != pd)
                    {
                    IECProperty ecProp = pd.ECProperty;

                    if (null != ecProp)
                        {
                        IECInstance retInstance = ((IECCustomAttributeContainer)ecProp).GetCustomAttributes("StandardValues");

                        if (null != retInstance)
                            return m_standardValuesCustomAttributes = retInstance;
                        }
                    }
                }

            return null;
            }
       }

    /// <summary>
    /// Shows a boolean property with the strings from its "BooleanDisplay" attribute and limits
    /// editing to those two strings.
    /// </summary>
    internal class ECBooleanDisplayTypeConverter : Bentley.ECObjects.UI.ECBaseStandardValuesTypeConverter
        {
        private IECInstance m_booleanDisplayCustomAttributes;

        public ECBooleanDisplayTypeConverter()
            {
            m_booleanDisplayCustomAttributes = null;
            }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
            // Without the attribute the result is the literal "True" or "False"; non-boolean
            // values and other target types go to the base converter.
            if (destinationType == typeof(string) && value is Boolean)
                {
                bool boolValue = (bool)value;

                IECInstance booleanDisplayCA = this.GetBooleanDisplayCustomAttributes(context);
                if (null == booleanDisplayCA)
                    return boolValue ? "True" : "False";

                return boolValue ? booleanDisplayCA["TrueString"].StringValue : booleanDisplayCA["FalseString"].StringValue;
                }
            return base.ConvertTo(context, culture, value, destinationType);
            }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            // With the attribute, only an exact match with TrueString gives true; any other
            // string, FalseString or not, gives false. Without the attribute the result is null.
            if (value.GetType() == typeof(string))
                {
                IECInstance booleanDisplayCA = this.GetBooleanDisplayCustomAttributes(context);
                if (null == booleanDisplayCA)
                    return null;

                return ((string)value).Equals(booleanDisplayCA["TrueString"].StringValue);
                }
            return base.ConvertFrom(context, culture, value);
            }

        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
            {
            IECInstance booleanDisplayCA = this.GetBooleanDisplayCustomAttributes(context);
            if (null == booleanDisplayCA)
                return null;

            // FalseString is listed first and TrueString second.
            string[] values = new string[2];
            values[0] = booleanDisplayCA["FalseString"].StringValue;
            values[1] = booleanDisplayCA["TrueString"].StringValue;

            return new TypeConverter.StandardValuesCollection(values);
            }

        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
            {
            // The list is reported as exclusive even when there is no attribute and
            // GetStandardValues returns null.
            return true;
            }

        /// <summary>
        /// Uses the same lookup and caching as the standard-values converter, but asks for the
        /// "BooleanDisplay" attribute.
        /// </summary>
        private IECInstance GetBooleanDisplayCustomAttributes(ITypeDescriptorContext context)
            {
            if (null != m_booleanDisplayCustomAttributes)
                return m_booleanDisplayCustomAttributes;

            if (null != context)
                {
                IECPropertyPropertyDescriptor pd = context.PropertyDescriptor as IECPropertyPropertyDescriptor;

                if (null != pd)
                    {
                    IECProperty ecProp = pd.ECProperty;

                    if (null != ecProp)
                        {
                        IECInstance retInstance = ((IECCustomAttributeContainer)ecProp).GetCustomAttributes("BooleanDisplay");

                        if (null != retInstance)
                            return m_booleanDisplayCustomAttributes = retInstance;
                        }
                    }
                }

            return null;
            }
        }
    }
