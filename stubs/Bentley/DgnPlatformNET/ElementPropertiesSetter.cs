// Stand-in for the host's element property setter (Bentley.DgnPlatformNET.ElementPropertiesSetter): the level, color,
// weight and line style it is given are written onto each element it is applied to (level by name, color, weight and
// style as the element's "color", "weight" and "style" values).
using System.Globalization;
using System.Linq;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class ElementPropertiesSetter
    {
        private LevelId? level;
        private uint? color;
        private uint? weight;
        private int? style;

        public void SetLevel(LevelId levelId) { level = levelId; }

        public void SetColor(uint value) { color = value; }

        public void SetWeight(uint value) { weight = value; }

        /// <summary>The line style number (SymbologyValue.StyleByLevel: by level), written as the element's "style" value.</summary>
        public void SetLinestyle(int styleId, LineStyleParams styleParams) { style = styleId; }

        public bool Apply(Element element)
        {
            if (level.HasValue)
            {
                DesignData design = element.Data.Model?.Design ?? element.TargetModel?.Design ?? HostRuntime.ActiveDesign;
                LevelData data = design?.Levels.FirstOrDefault(l => l.Id == level.Value.Value);
                if (data != null) element.Data.Level = data.Name;
            }
            if (color.HasValue) element.Data.Values["color"] = color.Value.ToString(CultureInfo.InvariantCulture);
            if (weight.HasValue) element.Data.Values["weight"] = weight.Value.ToString(CultureInfo.InvariantCulture);
            if (style.HasValue) element.Data.Values["style"] = style.Value == (int)SymbologyValue.StyleByLevel ? "ByLevel" : style.Value.ToString(CultureInfo.InvariantCulture);
            return true;
        }
    }
}
