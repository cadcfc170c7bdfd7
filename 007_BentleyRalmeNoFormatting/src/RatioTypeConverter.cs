using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;
using System.Globalization;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Property-grid converter that hands ratio values to the formatting provider registered under
    /// FormatGuid in both directions.
    /// </summary>
    public class RatioTypeConverter : ECCustomFormatTypeConverter
        {
        /// <summary>
        /// Created on first read of ExtendedType and reused afterwards. The check and the
        /// assignment are not locked.
        /// </summary>
        private static IECInstance s_ExtendedType;

        /// <summary>
        /// The unique Format GUID for the Ratio format.
        /// </summary>
        public const string FormatGuid = "{8D42A842-E8AE-4c04-98B3-0B71ADEE5F14}";
        /// <summary>
        /// The unique Type name for the Ratio extended type.
        /// </summary>
        public const string TypeName = "Civil.UserInterface.Ratio";

        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType in ECProperty editors for presentation of ECProperty of this type
        /// </summary>
        public static IECInstance ExtendedType
            {
            get
                {
                // The lazy check means the extended type is created and bound to this converter
                // once per process. Every later caller shares that same instance.
                if (null == s_ExtendedType)
                    {
                    s_ExtendedType = ECPropertyPane.CreateExtendedType (TypeName);
                    // Binds the extended type to this converter class. Without this step, a
                    // property tagged with the type would not be routed here.
                    ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (RatioTypeConverter));
                    }

                return s_ExtendedType;
                }
            }

        /// <summary>
        /// Must convert the provided value into a string suitable for editing and must obey culture.
        /// </summary>
        /// <param name="propVal">Provides any useful context for conversion. Will generally be provided even for non member ECProperties shown by stand-alone ECPropertyGrid
        /// controls (as opposed to using ECPropertyPane).</param>
        /// <param name="propertyDescriptor">Can be ignored.</param>
        /// <param name="coordinateIndex">Not really used. Just pass to base type converters.</param>
        /// <param name="culture">Will be the culture to use for any output string, unless null, in which case use InvariantCulture.</param>
        /// <param name="value">The value to be converted</param>
        /// <returns>A <see cref="System.String"/>.
        /// </returns>
        public override string ConvertToString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, object value)
            {
            // A null value shows as an empty cell and is never passed to the provider.
            if (null == value)
                {
                return string.Empty;
                }

            // The culture argument is not passed on. The provider's own format settings decide the
            // text, and null goes in as its second argument.
            return FormattingProvidersManager.Instance[FormatGuid].FormatValue (value, null);
            }

        /// <summary>
        /// Must convert the provided string into a form suitable for passing to SetValue, and must obey culture.
        /// </summary>
        /// <param name="propVal">Provides any useful context for conversion. Will generally be provided even for non member ECProperties shown by stand-alone ECPropertyGrid
        /// controls (as opposed to using ECPropertyPane)</param>
        /// <param name="propertyDescriptor">Can be ignored.</param>
        /// <param name="coordinateIndex">Not really used. Just pass to base type converters.</param>
        /// <param name="culture">Will be the culture to use for any output string, unless null, in which case use InvariantCulture.</param>
        /// <param name="value">The value to be converted</param>
        /// <returns>A <see cref="System.Object"/>.
        /// </returns>
        public override object ConvertFromString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, string value)
            {
            // Parsing is left entirely to the provider, including null or empty text and any
            // failure it reports. The culture is not passed on here either.
            return FormattingProvidersManager.Instance[FormatGuid].Parse (value, null);
            }
        }
    }
