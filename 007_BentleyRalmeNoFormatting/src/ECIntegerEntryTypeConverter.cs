/*
 * Converts integer-entry properties between text and IntegerEntry objects, building on
 * BaseECTypeConverter's context lookup. Display text comes from a passed string, from an
 * IntegerEntry (passed in or read from the property's native value), or from a struct's "Value"
 * member. Parsing always builds a new IntegerEntry from invariant-culture digits. IntegerEntry
 * values given directly to ConvertFrom pass through untouched.
 */
#region Using Directives

using System;
using System.Globalization;
using System.ComponentModel;

using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

#endregion Using Directives

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Type converter class that can be used as an EC Type Converter
    /// </summary>
    public class ECIntegerEntryTypeConverter : BaseECTypeConverter
        {
        #region Public Overrides
        /// <summary>
        /// Converts the IECPropertyValue to a string.
        /// </summary>
        /// <returns>The string representation for the IECPropertyValue.</returns>
        public override string ConvertToString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex,
             CultureInfo culture, object value)
            {
            if (value == null)
                {
                return null;
                }

            // A string value is treated as display text already and returned unchanged.
            if (value.GetType() == typeof(string))
                {
                return (string)value;
                }
            else
                {
                IntegerEntry integerEntry = value as IntegerEntry;
                if (integerEntry == null)
                    {
                    // When the passed value is not an IntegerEntry, the entry held in the
                    // property's native value is used instead. propVal must therefore be non-null
                    // on this path.
                    integerEntry = propVal.NativeValue as IntegerEntry;
                    }
                if (null != integerEntry)
                    {
                    return integerEntry.Value.ToString();
                    }

                var structValue = propVal as IECStructValue;
                if (null != structValue)
                    {
                    // Struct-backed values are read from their member named Value; a member
                    // holding 42 yields "42".
                    return structValue["Value"].IntValue.ToString();
                    }

                return string.Empty;
                }
            }

        /// <summary>
        /// Converts the string into an object suitable for the value of an IECPropertyValue.
        /// </summary>
        /// <returns>The object representation of the string.</returns>
        public override object ConvertFromString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex,
             CultureInfo culture, string value)
            {
            if (null == propVal)
                {
                throw new ArgumentNullException("propVal");
                }

            object nativeValue = propVal.NativeValue;

            // Parsing ignores both the culture argument and the native value. "15" gives
            // IntegerEntry(15, false), null text gives 0, and non-numeric text such as "abc"
            // throws a FormatException from Convert.ToInt32.
            return new IntegerEntry(Convert.ToInt32(value, CultureInfo.InvariantCulture), false);
            }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
            {
            if (sourceType == typeof(IntegerEntry))
                {
                return true;
                }
            return base.CanConvertFrom(context, sourceType);
            }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            // The value must be non-null, because its runtime type is read before any fallback.
            if (value.GetType() == typeof(IntegerEntry))
                {
                return value;
                }
            return base.ConvertFrom(context, culture, value);
            }
        #endregion Public Overrides
        }
    }
