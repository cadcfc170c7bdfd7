using System;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Interface for an object that provides station formats and station settings.
    /// </summary>
    public interface IStationFormatSettings
        {
        /// <summary>Gets the interface pointer (as a long) for the native environment, not for native CIF.
        /// Using this call to get a native pointer is only meant for the environment specific implementations of this interface.  It is not meant for any other purpose.
        /// </summary>
        /// <returns> The interface pointer.</returns>
        IntPtr GetNative ( );

        /// <summary>Gets and Sets the precision of the formated station (and/or offset) value.</summary>
        int Precision { get; set; }

        /// <summary>Gets and Sets the format of the station.</summary>
        int StationFormat { get; set; }

        /// <summary>Gets and Sets the value used for station name with the <see cref="StationFormat.Equation"/> format.</summary>
        int EquationValue { get; set; }

        /// <summary>Gets and Sets a value indicates if the delimiter is shown in the station value.</summary>
        char Delimiter { get; set; }

        /// <summary>Gets and Sets a value indicates if the unit length is override in the station value.</summary>
        bool OverrideUnitLengthStation { get; set; }

        /// <summary>Gets and Sets the unit station length value used to format the value.</summary>
        double UnitStationLength { get; set; }
        }

    /// <summary>
    /// Classes that implement this interface provide the ability to format and parse station values.
    /// </summary>
    public interface IStationFormattingProvider : IFormattingProvider
        {
        /// <summary>
        /// Convert a value to a string using the given station format settings.
        /// </summary>
        /// <param name="value">A value to convert to a formatted string.</param>
        /// <param name="flags">Object containing flags about what value should be used.  If null, no format flags provided.</param>
        /// <param name="formatSettings">The station format settings to use.</param>
        /// <returns>Human readable version of value.</returns>
        string FormatValue (object value, object flags, IStationFormatSettings formatSettings);

        /// <summary>
        /// Parse a station string into a station value and the index of its station equation.
        /// </summary>
        /// <param name="dValue">The parsed station value.</param>
        /// <param name="nIndex">The index of the station equation.</param>
        /// <param name="textValue">Formatted string value to parse.</param>
        /// <param name="flags">Object containing flags about what value should be used.  If null, no format flags provided.</param>
        /// <returns>Status of the parse.</returns>
        int StringToStationByIndex (out double dValue, out int nIndex, string textValue, object flags);

        /// <summary>
        /// Parse a station string into a station value and the name of its station equation.
        /// </summary>
        /// <param name="dValue">The parsed station value.</param>
        /// <param name="szName">The name of the station equation.</param>
        /// <param name="textValue">Formatted string value to parse.</param>
        /// <param name="flags">Object containing flags about what value should be used.  If null, no format flags provided.</param>
        /// <returns>Status of the parse.</returns>
        int StringToStationByName (out double dValue, out string szName, string textValue, object flags);

        /// <summary>
        /// Convert a value to a string using the given station format settings.
        /// </summary>
        /// <param name="value">A value to convert to a formatted string.</param>
        /// <param name="formatSettings">The station format settings to use.</param>
        /// <returns>Human readable version of value.</returns>
        string FormatValue (object value, IStationFormatSettings formatSettings);
        }
    }
