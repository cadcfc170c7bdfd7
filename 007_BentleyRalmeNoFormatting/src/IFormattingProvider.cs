using System;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Interface that allows classes to provide class specific formatting and parsing functionality.
    /// </summary>
    /// <remarks>
    /// <para>
    /// Contains methods needed to format all values that are understood by a class via its features and properties.
    /// Any model that should be mentioned goes here as well.  Was considered putting a link to a sample where the interface
    /// is used, but decided that property providers explains how a type is associated with a provider.
    /// </para>
    /// <para>
    /// In <see cref="IAngleFormattingProvider"/> and <see cref="ISlopeFormattingProvider"/> the INTERFACE has functions called "FormatValue"
    /// which take parameters called "format" and "otherFormat".  Please note that this API (not interface) provide that:
    /// <list type="number">
    /// <item>
    /// <description>"format" means the <see cref="AngleFormat"/> or <see cref="SlopeFormat"/> with the entire traditional family passed.</description>
    /// </item>
    /// <item>
    /// <description>"otherFormat" means the <see cref="QuadrantFlags"/> or SHAPING_PRECISION_MASK respectively - see <see cref="FormattingProviders.FormatAngle(double,int,Model,int,AngleFormat,QuadrantFlags)"/>.</description>
    /// </item>
    /// </list>
    /// </para>
    /// <seealso cref="AngleFormat"/>
    /// <seealso cref="SlopeFormat"/>
    /// <seealso cref="DirectionFormat"/>
    /// <seealso cref="FormattingProviders.FormatAngle(double,int,Model,AngleFormat,QuadrantFlags)"/>
    /// </remarks>
    public interface IFormattingProvider
        {
        /// <summary>Gets the <see cref="Guid"/> that identifies the provider set.</summary>
        Guid Id { get; }

        /// <summary>
        /// Convert a value to a string based on various settings where value was obtained from a context independent <see cref="System.ComponentModel.PropertyDescriptor"/>.
        /// </summary>
        /// <param name="value">
        /// Value (of any type) that should formated.
        /// If value is an int and the type that you are trying to convert to is an unnamed enum, this value is assumed to be a flag.
        /// </param>
        /// <param name="flags">
        /// A set of <see cref="IMetaData"/> flags to pass to the formatting provider, represented as an integer.  This this not have to be specified if
        /// there are no flags or 0.
        /// </param>
        /// <returns>Human readable version of value.</returns>
        string FormatValue (object value, object flags);

        /// <summary>
        /// Convert a value to a string based on various settings where value was obtained from a context/model dependent <see cref="System.ComponentModel.PropertyDescriptor"/>.
        /// </summary>
        /// <param name="value">
        /// Value (of any type) that should formated.
        /// If value is an int and the type that you are trying to convert to is an unnamed enum, this value is assumed to be a flag.
        /// </param>
        /// <param name="flags">
        /// A set of <see cref="IMetaData"/> flags to pass to the formatting provider, represented as an integer.  This this not have to be specified if
        /// there are no flags or 0.
        /// </param>
        /// <param name="model">The current applications file settings or null.</param>
        /// <returns>Human readable version of value.</returns>
        string FormatValue (object value, object flags, object model);

        /// <summary>
        /// Convert a value to a string based on various settings where value was obtained from a context/model dependent <see cref="System.ComponentModel.PropertyDescriptor"/>.
        /// </summary>
        /// <param name="value">Value (of any type) that should formated.</param>
        /// <param name="flags">
        /// A set of <see cref="IMetaData"/> flags to pass to the formatting provider, represented as an integer.  This this not have to be specified if
        /// there are no flags or 0.
        /// </param>
        /// <param name="model">The current applications file settings or null.</param>
        /// <param name="precision">An <see cref="IMetaData"/> flag to pass to the formatting provider, represented as an integer.  This this not have to be specified if not present or 0.</param>
        /// <returns>Human readable version of value.</returns>
        string FormatValue (object value, object flags, object model, int precision);

        /// <summary>
        /// Create an instance of the type that this provider supports, by parsing a string using the indicated flags.
        /// </summary>
        /// <param name="textValue">Formatted string value to parse.</param>
        /// <param name="flags">
        /// A set of <see cref="IMetaData"/> flags to pass to the formatting provider, represented as an integer.  This this not have to be specified if
        /// there are no flags or 0.
        /// </param>
        /// <returns>Instance of a class suitable to be passed to <see cref="IValueProviderHandle.Provider"/>.</returns>
        object Parse (string textValue, object flags);
        }
    }
