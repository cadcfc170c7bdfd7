// Stand-in for the host's font table: the host here has no font resources of its own (MicroStation or SHX fonts), so
// only the Windows TrueType fonts installed on this machine (System.Drawing's font families) are found, by name
// without regard to case.
using System;
using FontFamily = System.Drawing.FontFamily;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class FontsObject : Fonts
    {
        [System.Runtime.CompilerServices.IndexerName("_Default")]
        public Font this[object Name]
        {
            get
            {
                Font font = Find(MsdFontType.msdFontTypeWindowsTrueType, Convert.ToString(Name));
                if (font == null)
                    throw new ArgumentException("Font " + Name + " not found");
                return font;
            }
        }

        public Font Find(MsdFontType Type, string Name, object Source = null)
        {
            if (Type != MsdFontType.msdFontTypeWindowsTrueType || string.IsNullOrEmpty(Name))
                return null;
            foreach (FontFamily family in FontFamily.Families)
                if (string.Equals(family.Name, Name.Trim(), StringComparison.OrdinalIgnoreCase))
                    return new FontObject(family.Name, Type);
            return null;
        }
    }
}
