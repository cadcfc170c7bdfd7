// Stand-in for the host's text style (Bentley.DgnPlatformNET.DgnTextStyle): a named style of a design file, kept in the
// file's properties as "TextStyle:<name>" = "<height>;<width>;<underlined>" (master units), made with the host key-in
// "textstyle create <name> <height> <width>". Setting a property changes this style object, which text made with it
// takes; the file's copy is left as it is.
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public partial class DgnTextStyle
    {
        internal const string Prefix = "TextStyle:";
        private readonly Dictionary<TextStyleProperty, double> values = new Dictionary<TextStyleProperty, double>();

        internal DgnTextStyle(string name, string stored)
        {
            Name = name;
            double[] parts = stored.Split(';').Select(p => double.Parse(p, CultureInfo.InvariantCulture)).ToArray();
            values[TextStyleProperty.Height] = parts[0];
            values[TextStyleProperty.Width] = parts[1];
            values[TextStyleProperty.IsUnderlined] = parts.Length > 2 ? parts[2] : 0;
        }

        public string Name { get; }

        internal static IEnumerable<DgnTextStyle> Of(DesignData design)
        {
            return design.Properties.Where(p => p.Key.StartsWith(Prefix)).Select(p => new DgnTextStyle(p.Key.Substring(Prefix.Length), p.Value)).ToList();
        }

        public StatusInt GetProperty(TextStyleProperty property, out double value)
        {
            return values.TryGetValue(property, out value) ? StatusInt.Success : StatusInt.Error;
        }

        public StatusInt SetProperty(TextStyleProperty property, uint value)
        {
            values[property] = value;
            return StatusInt.Success;
        }

        public StatusInt SetProperty(TextStyleProperty property, double value)
        {
            values[property] = value;
            return StatusInt.Success;
        }

        internal double Value(TextStyleProperty property)
        {
            return values[property];
        }
    }
}
