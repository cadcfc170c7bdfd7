// Stand-in for the host's text styles of a file (DgnTextStyle.GetByName, Copy, Add; 216_Signals and 099_BraviLia take a
// label's style from the active file, else copy one from a library into it): a style is kept in the file's properties as
// "TextStyle:<name>" = "<height>;<width>;<underlined>" (see DgnTextStyle).
using System.Globalization;
using System.Linq;

namespace Bentley.DgnPlatformNET
{
    public partial class DgnTextStyle
    {
        /// <summary>The file's style of that name; null when it has none.</summary>
        public static DgnTextStyle GetByName(string name, DgnFile file)
        {
            if (file == null || file.Data == null)
                return null;
            return Of(file.Data).FirstOrDefault(s => s.Name == name);
        }

        /// <summary>A copy of the style with its current values, held by no file.</summary>
        public DgnTextStyle Copy()
        {
            DgnTextStyle copy = new DgnTextStyle(Name, Stored());
            foreach (var value in values)
                copy.values[value.Key] = value.Value;
            return copy;
        }

        /// <summary>Stores the style in the file (replacing one of its name).</summary>
        public StatusInt Add(DgnFile file)
        {
            if (file == null || file.Data == null)
                return StatusInt.Error;
            file.Data.Properties[Prefix + Name] = Stored();
            return StatusInt.Success;
        }

        private string Stored()
        {
            return string.Join(";", new[] { TextStyleProperty.Height, TextStyleProperty.Width, TextStyleProperty.IsUnderlined }
                .Select(p => { double v; GetProperty(p, out v); return v.ToString("R", CultureInfo.InvariantCulture); }));
        }
    }
}
