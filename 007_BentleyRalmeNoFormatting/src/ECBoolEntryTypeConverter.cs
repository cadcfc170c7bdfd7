using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// ECTypeConverter used to show boolean ECProperties as Yes/No within ECPropertyGrids.
    /// </summary>
    class ECBoolEntryTypeConverter : BaseECTypeConverter
        {
        /// <summary>
        /// Converts a BoolEntry value to its display string.
        /// </summary>
        /// <param name="propVal">Property value whose NativeValue is used when value is not a BoolEntry</param>
        /// <param name="propertyDescriptor">May supply the BooleanEntryDisplay custom attribute</param>
        /// <param name="coordinateIndex">Not used</param>
        /// <param name="culture">Not used</param>
        /// <param name="value">Value to be converted</param>
        /// <returns>Display string for the value</returns>
        /// <exception cref="ECObjectsException.CantConvert">Thrown when the value
        /// cannot be converted.</exception>
        public override string ConvertToString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, object value)
            {
            // A null value returns null, not an empty string.
            if (null == value)
                {
                return null;
                }

            // An exact string type check. Text that has already been formatted passes through
            // unchanged.
            if (typeof (string) == value.GetType ())
                {
                // Strings are passed to strongly typed TypeConverters constructed
                // by ECDiscoveredTypeConverterManager.LocateTypeConverter when an
                // ExtendedType is associated with an IECProperty.
                return (string) value;
                }

            var ecboolean = value as BoolEntry;
            if (null == ecboolean)
                {
                // If value is not a BoolEntry, the property value's own NativeValue is tried next.
                // This step needs a non-null propVal.
                ecboolean = propVal.NativeValue as BoolEntry;
                }

            if (null != ecboolean)
                {
                return ecboolean.Value ? TrueString (propertyDescriptor) : FalseString (propertyDescriptor);
                }

            // The struct check is made on propVal, not on value, so a struct-backed property is
            // displayed through its "Value" member.
            var ecbooleanSve = propVal as IECStructValue;
            if (null != ecbooleanSve)
                {
                // Casts the member's NativeValue to bool. A non-bool value throws
                // InvalidCastException.
                return (bool) ecbooleanSve["Value"].NativeValue ? TrueString (propertyDescriptor) : FalseString (propertyDescriptor);
                }

            throw new ECObjectsException.CantConvert (value.GetType ().FullName, typeof (string).FullName);
            }

        /// <summary>
        /// You shouldn't call this on this TypeConverter because ConvertToString doesn't allow
        /// a null propVal. Since ECPropertyPane and the stand-alone ECPropertyEditors provide
        /// this value appropriately you shouldn't even see this TypeConverter's ConvertTo method
        /// called (if you do something with ECTypeConverters has gone wrong).
        /// </summary>
        /// <param name="context">Also not used</param>
        /// <param name="culture">Not used</param>
        /// <param name="value">Not used</param>
        /// <param name="destinationType">Type being converted to.</param>
        /// <returns>caller decides what in an error</returns>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
            // Only a context-free conversion to string is handled here. Every other case goes to
            // the base converter.
            if (context!=null ||
                destinationType != typeof(string))
                {
                return base.ConvertTo (context, culture, value, destinationType);
                }

            // Passes a null propVal. A null or string value returns safely, but other values reach
            // propVal.NativeValue.
            return ConvertToString (null, null, 0, culture, value);
            }

        /// <summary>
        /// Returns true if the type passed in is typeof(BoolEntry).
        /// </summary>
        /// <returns>true if the type passed in is typeof(BoolEntry).</returns>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
            {
            // Only an exact BoolEntry type is accepted here. Derived types fall through to the
            // base converter.
            if (typeof (BoolEntry) == sourceType)
                {
                return true;
                }

            return base.CanConvertFrom(context, sourceType);
            }

        /// <summary>
        /// Returns value passed in if it is typeof(BoolEntry), otherwise base throws UnableToConvert.
        /// </summary>
        /// <param name="context">Not used</param>
        /// <param name="culture">Not used</param>
        /// <param name="value">IECProperty Value to be converted.</param>
        /// <returns>Value passed in if typeof(BoolEntry)</returns>
        /// <exception cref="NotSupportedException">Throws base implementation if value is not typeof(BoolEntry).</exception>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            // Dereferences value, so a null value throws NullReferenceException before the base
            // converter is reached.
            if (typeof (BoolEntry) == value.GetType ())
                {
                return value;
                }

            return base.ConvertFrom (context, culture, value);
            }

        /// <summary>
        /// Uses propVal.Value and value string constructed by SetBooleanDisplayStrings (or defaults)
        /// and sets new Value for propVal
        /// </summary>
        /// <param name="propVal">IECPropertyValue being set</param>
        /// <param name="propertyDescriptor">IECEnumerablePropertyDescriptor being set.</param>
        /// <param name="coordinateIndex">Used when SetValue encounters an array. Pass along to sub-TypeConverters.</param>
        /// <param name="culture">Ignored</param>
        /// <param name="value">String representation of value. Must exactly match or must match items above if
        /// SetBooleanDisplayStrings hasn't been called.</param>
        /// <returns></returns>
        public override object ConvertFromString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, string value)
            {
            if (null == value)
                {
                return null;
                }

            // Strings are passed to strongly typed TypeConverters constructed
            // by ECDiscoveredTypeConverterManager.LocateTypeConverter when an
            // ExtendedType is associated with an IECProperty.
            if (typeof (string) == value.GetType ())
                {
                // Reads NativeValue only for its side effect. A null propVal throws here.
                _ = propVal.NativeValue;
                // We do not overwrite the BooleanEntry's nativeValue member
                // with true of false. NativeValue holds whether or not "this"
                // is the native value or the default value.
                return new BoolEntry (value.Equals(TrueString (propertyDescriptor)), false);
                }

            // The value is a non-null string at this point, so this return cannot be reached.
            return null;
            }

        /// <summary>
        /// Helper method attempting to retreive TrueString from an IECInstance custom attribue
        /// </summary>
        /// <param name="propertyDescriptor">A PropertyDescriptor that may be an ECProperty that might have the custom attribute</param>
        /// <returns>Locanlized string from IECInstance on passed in PropertyValue if available, or 
        /// localized version of "Yes"</returns>
        private static string TrueString (PropertyDescriptor propertyDescriptor)
            {
            // Looks for a custom attribute on the property. If none is found, the localized "Yes"
            // is used.
            var ecPropertyDescriptor = propertyDescriptor as ECEnumerablePropertyDescriptor;
            if (null != ecPropertyDescriptor)
                {
                var enumerator = ecPropertyDescriptor.GetEnumerator ();
                // Reads Current without calling MoveNext. This relies on the enumerator exposing a
                // value before the first move.
                var ecPropertyValue = enumerator.Current;
                if (null != ecPropertyValue)
                    {
                    var booleanDisplayCustomAttribute = ecPropertyValue.Property.GetCustomAttributes (ECHelper.BOOLEAN_DISPLAY_CLASSNAME);
                    if (null != booleanDisplayCustomAttribute)
                        {
                        // Returns the attribute's TrueString as it is stored, with no
                        // localization.
                        return booleanDisplayCustomAttribute["TrueString"].StringValue;
                        }
                    }
                }

            return StringLocalizer.Instance.GetLocalizedString ("Yes");
            }

        /// <summary>
        /// Helper method attempting to retreive FalseString from an IECInstance custom attribue
        /// </summary>
        /// <param name="propertyDescriptor">A PropertyDescriptor that may be an ECProperty that might have the custom attribute</param>
        /// <returns>Locanlized string from IECInstance on passed in PropertyValue if available, or 
        /// localized version of "No"</returns>
        private static string FalseString (PropertyDescriptor propertyDescriptor)
            {
            // Mirrors TrueString. Both must read the same attribute so that the display pair stays
            // consistent.
            var ecPropertyDescriptor = propertyDescriptor as ECEnumerablePropertyDescriptor;
            if (null != ecPropertyDescriptor)
                {
                var enumerator = ecPropertyDescriptor.GetEnumerator ();
                var ecPropertyValue = enumerator.Current;
                if (null != ecPropertyValue)
                    {
                    var booleanDisplayCustomAttribute = ecPropertyValue.Property.GetCustomAttributes (ECHelper.BOOLEAN_DISPLAY_CLASSNAME);
                    if (null != booleanDisplayCustomAttribute)
                        {
                        return booleanDisplayCustomAttribute["FalseString"].StringValue;
                        }
                    }
                }

            return StringLocalizer.Instance.GetLocalizedString ("No");
            }
        /// <summary>
        /// Indicates whether this TypeConverter offers standard values
        /// </summary>
        /// <param name="context">Ignored</param>
        /// <returns>True, always</returns>
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
            {
            return true;
            }

        /// <summary>
        /// Indicates whether this TypeConverter forces GetStandardValues to be the
        /// only choice to be a part of the selection.
        /// </summary>
        /// <param name="context">Ignored</param>
        /// <returns>True, always</returns>
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
            {
            return true;
            }

        /// <summary>
        /// Provides the IECProperty editor with a "Standard Values" list suitable for Yes/No, or
        /// the values from the CustomAttribute constructed in SetBooleanDisplayStrings.
        /// </summary>
        /// <param name="context">Provides the IECProperty to check for BooleanDisplayStrings CA</param>
        /// <returns>StandardValues Yes and No if BooleanDisplayStrings has not been called.
        /// Otherwise TrueString is first followed by FalseString.</returns>
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
            {
            // The order matters: the true string goes first and the false string second, matching
            // what the grid lists.
            var standardValues = new string[2];
            if (null != context)
                {
                standardValues[0] = TrueString (context.PropertyDescriptor);
                standardValues[1] = FalseString (context.PropertyDescriptor);
                }
            else
                {
                // With no context, the bool names are used in the UI culture, not "Yes"/"No". This
                // means ConvertFromString will not match them.
                bool[] trueFalse = new bool [] { true, false };
                standardValues[0] = trueFalse[0].ToString(CultureInfo.CurrentUICulture);
                standardValues[1] = trueFalse[1].ToString(CultureInfo.CurrentUICulture);
                }

            return new StandardValuesCollection(standardValues);
            }
        }
    }
