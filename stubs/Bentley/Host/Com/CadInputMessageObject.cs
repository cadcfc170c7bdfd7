// Part of the Bentley host stand-in: the input message the COM input queue's GetInput returns, read from one line of the
// host's input ("point absolute x,y[,z]", "reset", or a key-in).
using System.Globalization;
using System.Linq;
using MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class CadInputMessageObject : CadInputMessage
    {
        public MsdCadInputType InputType { get; private set; }
        public Point3d Point { get; private set; }
        public string Keyin { get; private set; } = string.Empty;

        public static CadInputMessageObject Parse(string line)
        {
            string text = (line ?? "reset").Trim();
            const string point = "point absolute";
            if (text.StartsWith(point, System.StringComparison.OrdinalIgnoreCase))
            {
                double[] xyz = text.Substring(point.Length).Trim().Split(',').Select(w => double.Parse(w, CultureInfo.InvariantCulture)).ToArray();
                return new CadInputMessageObject
                {
                    InputType = MsdCadInputType.msdCadInputTypeDataPoint,
                    Point = new Point3d { X = xyz[0], Y = xyz[1], Z = xyz.Length > 2 ? xyz[2] : 0 },
                };
            }
            if (text.Equals("reset", System.StringComparison.OrdinalIgnoreCase))
                return new CadInputMessageObject { InputType = MsdCadInputType.msdCadInputTypeReset };
            return new CadInputMessageObject { InputType = MsdCadInputType.msdCadInputTypeKeyin, Keyin = text };
        }
    }
}
