// Stand-in for the host's dimension style (Bentley.DgnPlatformNET.DimensionStyle), what 197_PavementMarkingTool's
// stripe label calls: the active settings (an unnamed style), a file's style by name, and integer properties set on
// the style object (kept on it, as the host keeps a changed style until it is written).
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET
{
    public partial class DimensionStyle
    {
        private readonly Dictionary<DimStyleProp, int> integers = new Dictionary<DimStyleProp, int>();

        /// <summary>The active dimension settings of the file: an unnamed style.</summary>
        public static DimensionStyle GetSettings(DgnFile file)
        {
            return new DimensionStyle(string.Empty);
        }

        /// <summary>The file's style of that name; null when it has none.</summary>
        public static DimensionStyle GetByName(string name, DgnFile file)
        {
            if (name == null || file == null || file.Data == null || !file.Data.Properties.ContainsKey(Bentley.Host.Com.DimensionStyleObject.Prefix + name))
                return null;
            return new DimensionStyle(name);
        }

        public StatusInt SetIntegerProp(int value, DimStyleProp property)
        {
            integers[property] = value;
            return StatusInt.Success;
        }

        public StatusInt GetIntegerProp(out int value, DimStyleProp property)
        {
            return integers.TryGetValue(property, out value) ? StatusInt.Success : StatusInt.Error;
        }
    }
}
