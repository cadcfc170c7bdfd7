/*
 * Tests the formatting type converters. A meter provider registered under the distance format id
 * makes the distance converter format and parse through it. Other tests cover NaN handling of
 * empty text, the fallback for an unknown format id, option and integer conversions, and XML round
 * trips of entries. One test switches the thread culture and restores it before returning.
 */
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
        /// <summary>
        /// Uses the distance converter's format id, so the converter finds this provider when it
        /// formats or parses.
        /// </summary>
        public Guid Id { get { return new Guid(ECDistanceTypeConverter.FormatGuid); } }
        /// <summary>
        /// Example: 1.5 gives "1.50m". The invariant culture keeps the decimal point whatever the
        /// thread's culture is.
        /// </summary>
        public string FormatValue(object value, object flags) { return ((double)value).ToString("0.00", CultureInfo.InvariantCulture) + "m"; }
        /// <summary>
        /// The longer overloads ignore their extra arguments and format the same way.
        /// </summary>
        public string FormatValue(object value, object flags, object model) { return FormatValue(value, flags); }
        public string FormatValue(object value, object flags, object model, int precision) { return FormatValue(value, flags); }
        public string FormatValue(object value, object flags, object model, int precision, int format) { return FormatValue(value, flags); }
        public string FormatValue(object value, object flags, object model, int precision, int format, object otherFormat) { return FormatValue(value, flags); }
        public object Parse(string textValue, object flags)
        {
            double value;
            // TrimEnd drops the trailing unit, so "2.25m" parses to 2.25; text that is still not a
            // number gives null.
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
            // Done in the static constructor so that the provider is in the process-wide manager
            // before any test of this class runs.
            FormattingProvidersManager.Instance.RegisterProvider(new MeterProvider());
        }

        [Fact]
        public void DistanceGoesThroughItsRegisteredProvider()
        {
            var converter = new ECDistanceTypeConverter();
            Assert.Equal("1.50m", converter.ConvertTo(null, CultureInfo.InvariantCulture, 1.5, typeof(string)));
            Assert.Equal(2.25, converter.ConvertFrom(null, CultureInfo.InvariantCulture, "2.25m"));
            // NaN is expected to format as empty text.
            Assert.Equal("", converter.ConvertTo(null, CultureInfo.InvariantCulture, double.NaN, typeof(string)));
        }

        [Fact]
        public void EmptyTextIsNaNOnlyWhereTheConverterAllowsIt()
        {
            Assert.Throws<FormatException>(() => new ECDistanceTypeConverter().ConvertFrom(null, CultureInfo.InvariantCulture, ""));
            // The NaN-allowing time converter, as a property pane finds it through the extended type it is registered for.
            ECTimeTypeConverter.GetExtendedType(NaNProcessing.Allowed);
            Type nanTime = Bentley.ECObjects.ECObjects.ExtendedTypeHelper.LocateTypeConverter("Civil.UserInterface.NaNTime", true);
            // The second argument lets Activator use a non-public constructor.
            var nanConverter = (System.ComponentModel.TypeConverter)Activator.CreateInstance(nanTime, true);
            Assert.True(double.IsNaN((double)nanConverter.ConvertFrom(null, CultureInfo.InvariantCulture, "")));
            Assert.Throws<FormatException>(() => new ECDistanceTypeConverter().ConvertFrom(null, CultureInfo.InvariantCulture, "abc"));
        }

        [Fact]
        public void UnknownFormatFallsBackToPlainText()
        {
            // A fresh random id matches no registered provider, and the fallback is expected to
            // give the value's plain text.
            Assert.Equal("3.5", FormattingProvidersManager.Instance[Guid.NewGuid()].FormatValue(3.5, null));
        }

        /// <summary>
        /// A context whose members all return null or do nothing, to check that conversion still
        /// works when a context is supplied without an instance or property.
        /// </summary>
        sealed class GridContext : System.ComponentModel.ITypeDescriptorContext
        {
            public System.ComponentModel.IContainer Container { get { return null; } }
            public object Instance { get { return null; } }
            public System.ComponentModel.PropertyDescriptor PropertyDescriptor { get { return null; } }
            public bool OnComponentChanging() { return false; }
            public void OnComponentChanged() { }
            public object GetService(Type serviceType) { return null; }
        }

        [Fact]
        public void OptionConverterWithAContextConvertsToTheRequestedType()
        {
            // 7 is not a defined Side value, yet the converter is expected to return its text.
            Assert.Equal("7", new ECOptionTypeConverter<Side>().ConvertTo(new GridContext(), CultureInfo.InvariantCulture, 7, typeof(string)));
        }

        [Fact]
        public void StringSetOnAnIntTypeIsConverted()
        {
            int stored = 0;
            var type = new GenericLightweightType<int>("Count", null, (object i, object p, int a, Bentley.ECObjects.Instance.IECPropertyValue v, int value) => stored = value);
            // The setter delegate receives an int, so "5" must be converted before the delegate is
            // called.
            type.SetStringValue(null, null, -1, null, "5");
            Assert.Equal(5, stored);
        }

        [Fact]
        public void EntriesRoundTripThroughTheirXmlSerializers()
        {
            Loader.Load();
            var structClass = new Bentley.ECObjects.Schema.ECClass("PathEntry");
            structClass.Add(new Bentley.ECObjects.Schema.ECProperty("Value", Bentley.ECObjects.ECObjects.StringType));
            var structValue = new Bentley.ECObjects.Instance.ECStructValue(new Bentley.ECObjects.Schema.ECProperty("Path", structClass), null, -1);
            // The comma in the path checks that text containing a comma comes back whole.
            structValue["Value"].StringValue = @"C:\a,b\c.dgn";
            IXmlSerializer files = XmlSerializerAttribute.GetXmlSerializer(typeof(Bentley.RalmeNo.Objects.FileSystemEntry)).Serializer;
            // Both the file-system serializer and the string serializer are expected to read back
            // a StringEntry with the same text.
            Assert.Equal(@"C:\a,b\c.dgn", ((Bentley.RalmeNo.Objects.StringEntry)files.Deserialize(null, files.Serialize(structValue))).Value);
            IXmlSerializer strings = XmlSerializerAttribute.GetXmlSerializer(typeof(Bentley.RalmeNo.Objects.StringEntry)).Serializer;
            Assert.Equal(@"C:\a,b\c.dgn", ((Bentley.RalmeNo.Objects.StringEntry)strings.Deserialize(null, strings.Serialize(structValue))).Value);

            CultureInfo current = CultureInfo.CurrentCulture;
            var tilde = (CultureInfo)CultureInfo.InvariantCulture.Clone();
            // A culture whose negative sign is "~", so -12 round-trips only if writing and reading
            // agree under the thread's culture.
            tilde.NumberFormat.NegativeSign = "~";
            // Set on the current thread and restored in the finally block, so later tests on this
            // thread keep their culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = tilde;
            try
            {
                IXmlSerializer integers = XmlSerializerAttribute.GetXmlSerializer(typeof(Bentley.RalmeNo.Objects.IntegerEntry)).Serializer;
                Assert.Equal(-12, ((Bentley.RalmeNo.Objects.IntegerEntry)integers.Deserialize(null, integers.Serialize(new Bentley.RalmeNo.Objects.IntegerEntry(-12, false)))).Value);
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = current; }
        }
    }
}
