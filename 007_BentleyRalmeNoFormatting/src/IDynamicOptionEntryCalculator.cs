using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using System.ComponentModel;


namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// This interface defines the set of methods that a class must have to calculate dynamic option entries.
    /// </summary>
    public interface IDynamicOptionEntryCalculator
        {
        /// <summary>
        /// Gets a list of standard values for the specified EC Property.  The returned collection is a sorted, case
        /// insensitive collection of unique values.  This object can be laxely typed ie null items should be a set of the same type.
        /// </summary>
        /// <param name="propVal">PropertyValue with the DynamicOption entry.</param> 
        /// <returns>If succesful it returns a set of standard values.  This set can be empty but not null.</returns>
        /// <remarks>
        /// Implementation are destined to be used with <see cref="StandardValuesTranslator"/> or the static <see cref="DynamicOptionEntry"/>.<see cref="DynamicOptionEntry.TranslateMetaDataToStandardValues"/>
        /// </remarks>
        TypeConverter.StandardValuesCollection GetStandardValues (IECPropertyValue propVal);
        
        /// <summary>
        /// Convert the integer value to a string.
        /// </summary>
        /// <param name="propVal">EC property where value is persisted - not the metaData is read from for calculating standard values</param>
        /// <param name="culture">The culture to use when converting the integer value to a string.</param>
        /// <param name="value">The integer value to convert to a string.</param>
        /// <returns>If successful the string that represents the specified integer value, otherwise null.</returns>
        string ConvertToString (IECPropertyValue propVal, System.Globalization.CultureInfo culture, int value);

        /// <summary>
        /// Convert a string to an integer value.
        /// </summary>
        /// <param name="propVal">EC property where value is persisted - not the metaData is read from for calculating standard values</param>
        /// <param name="culture">The culture to use when converting the string to an integer value.</param>
        /// <param name="value">The string to convert to an integer value.</param>
        /// <returns>If successful returns the integer value that represents the specified string, otherwise 0.</returns>
        int ConvertFromString (IECPropertyValue propVal, System.Globalization.CultureInfo culture, string value);
        }
}
