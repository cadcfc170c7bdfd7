using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;
using System.ComponentModel;
using System.Globalization;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Extends Bentley.ECObjects.Controls BaseTypeConverter to provide custom support for the common strings class
    /// </summary>
    public class ECStringEntryTypeConverter : BaseECTypeConverter
        {
        /// <summary>
        /// Returns string representation of parameter
        /// </summary>
        /// <param name="propVal">IECPropertyValue being evaluated</param>
        /// <param name="propertyDescriptor">Not Used</param>
        /// <param name="coordinateIndex">For arrays two dimensional string arrays only</param>
        /// <param name="culture">Not used</param>
        /// <param name="value">Not used</param>
        /// <returns>string value contined on the IECPropertyValue passed in</returns>
        public override string ConvertToString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, object value)
            {
            // A string passes through unchanged, and a null value gives an empty string.
            var stringValue = value as string;
            if (null != stringValue)
                {
                return stringValue;
                }

            if (null != value)
                {
                var commonString = value as StringEntry;
                if (null == commonString)
                    {
                    // If value is not a StringEntry, the property's NativeValue is tried. This
                    // needs a non-null propVal.
                    commonString = propVal.NativeValue as StringEntry;
                    }

                if (null != commonString)
                    {
                    return commonString.Value;
                    }
                // The struct check is made on propVal, not value. It reads the "Value" member.
                var soToConvert = propVal as IECStructValue;
                if (null != soToConvert)
                    {
                    return soToConvert["Value"].StringValue;
                    }

                // Reached only for a non-null value that no route could convert.
                throw new ECObjectsException.CantConvert (value.GetType ().FullName, typeof (string).FullName);
                }

            return string.Empty;
            }

        /// <summary>
        /// Returns true if the type of the value passed in is a valid type, otherwise returns the base definition
        /// of the method.
        /// </summary>
        /// <returns>true if the value passed in is a string</returns>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
            {
            if (typeof (StringEntry) == sourceType)
                {
                return true;
                }
            if (typeof (string) == sourceType)
                {
                return true;
                }
            return base.CanConvertFrom(context, sourceType);
            }

        /// <summary>
        /// Returns value passed in if it is StringEntry, otherwise base throws UnableToConvert.
        /// </summary>
        /// <returns>Value passed in if typeof(StringEntry)</returns>
        /// <exception cref="NotSupportedException">Throws base implementation if value is not typeof(string).</exception>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            var commonString = value as StringEntry;
            if (null != commonString)
                {
                return commonString;
                }
            
            // Strings also reach the base converter here, even though CanConvertFrom reports them
            // as supported.
            return base.ConvertFrom(context, culture, value);
            }

        /// <summary>
        /// Sets a value on the IECPropertyValue passed in.
        /// </summary>
        /// <param name="propVal">IECPropertyValue to set</param>
        /// <param name="value">String value to set</param>
        /// <param name="propertyDescriptor">Not Used</param>
        /// <param name="coordinateIndex">For arrays</param>
        /// <param name="culture">Not used</param>
        public override object ConvertFromString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, string value)
            {
            if (null == propVal)
                {
                throw new ArgumentNullException ("propVal");
                }
            // Reads NativeValue only for its side effect, after the null check.
            _ = propVal.NativeValue;
            // A null value is wrapped as it is. The false flag is the same as in the bool
            // converter.
            return new StringEntry (value, false);
            }
        }
    }
