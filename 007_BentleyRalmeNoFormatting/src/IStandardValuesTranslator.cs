using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Controls how an EC Property of an enumeration type will appear as a combo box.  The return value of <see cref="IECProperty.IsEnumeration"/> must be
    /// true for this interface to be used.
    /// </summary>
    /// <remarks>
    /// To work this interface should be added to the enumeration type (as an attribute).  In this case strings from the <see cref="IECProperty.EnumerationDescription"/> are used.
    /// Also, you can create an ECEntry set (such as Angle or Distance) that implements this, for which the strings used are run through the current culture's <see cref="IStringsLocalizer"/>.
    /// </remarks>
    public interface IStandardValuesTranslator
        {
        /// <summary>
        /// Translates a set of ranges (min max pairs) into a semicolon separated list of strings in name/alias property - and enabled (true) min, max, min, max, ....
        /// </summary>
        /// <param name="property">
        /// The property to translate the ranges into.  This is only passed for historic reasons - the result from this call is the string value passed in either: <see cref="IECProperty.EnumerationDescription"/> or the <see cref="IECProperty"/>.<see cref="IECProperty.ExtendedType"/>
        /// </param>
        void TranslateToStandardValues (IECProperty property);
        }
    }
