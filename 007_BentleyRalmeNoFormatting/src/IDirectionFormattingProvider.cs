using System;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Classes that implement this interface provide the ability to format and parse direction angle values.
    /// </summary>
    /// <remarks>
    /// The interface provides the methods needed to work with a direction value.  The direction value may be an arbitrary
    /// object because the direction value may come from a user application data or instance data, or it may come from an
    /// EC object (either ECClass or ECObject).  It might even come from within a CIF enabled dialog, in which case the
    /// CIF dialog controls might be implementing the direction value as an arbitrary object.
    /// </remarks>
    public interface IDirectionFormattingProvider : IFormattingProvider
        {
        // Declare direction specific overloads of the FormatValue function.

        /// <summary>
        /// Convert a value to a string based on various settings.
        /// </summary>
        /// <param name="value">A value to convert to a formatted string.</param>
        /// <param name="flags">
        /// Object containing flags about what value should be used.  Flags can be from the
        /// same 'data source' as the value, an ECProperty for instance, or from an
        /// independent ECProperty containing update settings.  If null, no format flags provided.
        /// </param>
        /// <param name="model">
        /// Model that the point is associated with.  This can have a large impact on the formatted value,
        /// since the model hold all the settings, such as precision, direction format, unit system, 
        /// angle format.  If null, file settings are used.
        /// </param>
        /// <param name="precision">
        /// Flags to use when formatting the value.  An integer that has the semantics of the framework's
        /// 'DIRECTION_PRECISION_MASK' value.
        /// </param>
        /// <param name="format">
        /// Flags to use when formatting the value.  An integer that has the semantics of the framework's
        /// 'ANGLE_PRECISION_MASK' value.
        /// </param>
        /// <param name="otherFormat">
        /// Flags to use when formatting the value.  An integer that has the semantics of the framework's
        /// 'QUADRANT_FLAG' value.
        /// </param>
        /// <returns>Human readable version of value.</returns>
        string FormatValue (object value, object flags, object model, int precision, int format, object otherFormat);
        }
    }
