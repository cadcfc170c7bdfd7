using System;
using System.ComponentModel;
using System.Globalization;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Base of the converters of formatted numbers (distances, angles, stations, slopes...): a value is shown through the
    /// formatting provider registered for the converter's format id (FormattingProvidersManager) with the converter's
    /// flags, and text is parsed by that provider. NaN is shown as empty text and empty text read as NaN where the
    /// converter allows NaN; elsewhere empty text is refused.
    /// </summary>
    public abstract class BaseTypeConverter : BaseECTypeConverter
        {
        private readonly Guid m_formatId;
        private readonly NaNProcessing m_nanProcessing;

        protected BaseTypeConverter (Guid formatId, NaNProcessing nanProcessing)
            {
            m_formatId = formatId;
            m_nanProcessing = nanProcessing;
            }

        /// <summary>
        /// The id of the formatting provider the converter formats and parses with.
        /// </summary>
        public Guid FormatId
            {
            get { return m_formatId; }
            }

        public NaNProcessing NaNProcessing
            {
            get { return m_nanProcessing; }
            }

        /// <summary>
        /// The flags handed to the formatting provider (a derived converter's entry format or stationing).
        /// </summary>
        protected object FlagsCore { get; set; }

        public override string ConvertToString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, object value)
            {
            return Format (value);
            }

        public override object ConvertFromString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, string value)
            {
            return Parse (value);
            }

        public override bool CanConvertFrom (ITypeDescriptorContext context, Type sourceType)
            {
            return sourceType == typeof (string) || base.CanConvertFrom (context, sourceType);
            }

        public override bool CanConvertTo (ITypeDescriptorContext context, Type destinationType)
            {
            return destinationType == typeof (string) || base.CanConvertTo (context, destinationType);
            }

        public override object ConvertTo (ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
            if (destinationType == typeof (string) && GetPropertyValue (context) == null)
                return Format (value);
            return base.ConvertTo (context, culture, value, destinationType);
            }

        public override object ConvertFrom (ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            string text = value as string;
            if (text != null && text != ECHelper.VariesString && GetPropertyValue (context) == null)
                return Parse (text);
            return base.ConvertFrom (context, culture, value);
            }

        private string Format (object value)
            {
            if (value == null)
                return string.Empty;
            if (value is double && double.IsNaN ((double)value))
                return string.Empty;
            return FormattingProvidersManager.Instance[m_formatId].FormatValue (value, FlagsCore);
            }

        private object Parse (string text)
            {
            if (string.IsNullOrWhiteSpace (text))
                {
                if (m_nanProcessing == NaNProcessing.Allowed)
                    return double.NaN;
                throw new FormatException ("A value is required");
                }
            object parsed = FormattingProvidersManager.Instance[m_formatId].Parse (text, FlagsCore);
            if (parsed == null)
                throw new FormatException ("'" + text + "' is not a value of this kind");
            return parsed;
            }
        }
    }
