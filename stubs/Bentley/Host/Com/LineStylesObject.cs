// Stand-in for the host's COM line style table: the eight standard styles "0" to "7" (the stand-in's files hold no
// custom styles).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class LineStylesObject : LineStyles
    {
        public LineStyle this[string Name]
        {
            get
            {
                LineStyle style = Find(Name);
                if (style == null)
                    throw new System.ArgumentException("Line style " + Name + " not found");
                return style;
            }
        }

        public LineStyle Find(string Name)
        {
            int number;
            return int.TryParse(Name, out number) && number >= 0 && number <= 7 ? new LineStyleObject(number.ToString()) : null;
        }
    }
}
