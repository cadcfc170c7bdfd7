using System;
using System.Globalization;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.ResourceManager;
using Xunit;

namespace Bentley.RalmeNo.Formatting.Tests
{
    /// <summary>A distance provider as a host registers one: meters to two decimals with the unit, parsed back.</summary>
    public sealed class MeterProvider : IFormattingProvider
    {
        public Guid Id { get { return new Guid(ECDistanceTypeConverter.FormatGuid); } }
        public string FormatValue(object value, object flags) { return ((double)value).ToString("0.00", CultureInfo.InvariantCulture) + "m"; }
        public string FormatValue(object value, object flags, object model) { return FormatValue(value, flags); }
        public string FormatValue(object value, object flags, object model, int precision) { return FormatValue(value, flags); }
        public string FormatValue(object value, object flags, object model, int precision, int format) { return FormatValue(value, flags); }
        public string FormatValue(object value, object flags, object model, int precision, int format, object otherFormat) { return FormatValue(value, flags); }
        public object Parse(string textValue, object flags)
        {
            double value;
            return double.TryParse(textValue.TrimEnd('m'), NumberStyles.Float, CultureInfo.InvariantCulture, out value) ? (object)value : null;
        }
    }

    public sealed class NoLocalizer : IStringLocalizer
    {
        public string GetLocalizedString(string key) { return key; }
    }

    public enum Side { Left = 1, Right = 2 }

    public class TypeConverterTests
    {
        static TypeConverterTests()
        {
            FormattingProvidersManager.Instance.RegisterProvider(new MeterProvider());
        }

        [Fact]
        public void DistanceGoesThroughItsRegisteredProvider()
        {
            var converter = new ECDistanceTypeConverter();
            Assert.Equal("1.50m", converter.ConvertTo(null, CultureInfo.InvariantCulture, 1.5, typeof(string)));
            Assert.Equal(2.25, converter.ConvertFrom(null, CultureInfo.InvariantCulture, "2.25m"));
            Assert.Equal("", converter.ConvertTo(null, CultureInfo.InvariantCulture, double.NaN, typeof(string)));
        }

        [Fact]
        public void EmptyTextIsNaNOnlyWhereTheConverterAllowsIt()
        {
            Assert.Throws<FormatException>(() => new ECDistanceTypeConverter().ConvertFrom(null, CultureInfo.InvariantCulture, ""));
            // The NaN-allowing time converter, as a property pane finds it through the extended type it is registered for.
            ECTimeTypeConverter.GetExtendedType(NaNProcessing.Allowed);
            Type nanTime = Bentley.ECObjects.ECObjects.ExtendedTypeHelper.LocateTypeConverter("Civil.UserInterface.NaNTime", true);
            var nanConverter = (System.ComponentModel.TypeConverter)Activator.CreateInstance(nanTime, true);
            Assert.True(double.IsNaN((double)nanConverter.ConvertFrom(null, CultureInfo.InvariantCulture, "")));
            Assert.Throws<FormatException>(() => new ECDistanceTypeConverter().ConvertFrom(null, CultureInfo.InvariantCulture, "abc"));
        }

        [Fact]
        public void UnknownFormatFallsBackToPlainText()
        {
            Assert.Equal("3.5", FormattingProvidersManager.Instance[Guid.NewGuid()].FormatValue(3.5, null));
        }
    }
}
