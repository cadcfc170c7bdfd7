// Stand-in for the host's distance formatter (Bentley.DgnPlatformNET.DistanceFormatter): a distance in storage units
// (UOR) as text in the model's master units (the stand-in's master units are meters, sub units millimetres), to the set
// precision (3 decimals by default), with the set separators and, when asked, the unit label.
using System.Globalization;

namespace Bentley.DgnPlatformNET
{
    public class DistanceFormatter
    {
        private readonly DgnModel model;

        public DistanceFormatter(DgnModel model)
        {
            this.model = model;
        }

        public bool UnitLabelFlag { get; set; }
        public char DecimalSeparator { get; set; } = '.';
        public char ThousandsSeparator { get; set; } = ',';
        public DgnUnitFormat UnitFormat { get; set; } = DgnUnitFormat.MU;
        public PrecisionFormat Precision { get; set; } = PrecisionFormat.Decimal3Places;

        public string ToString(double uorValue)
        {
            double uorPerMaster = model == null ? 1 : model.Data.UorPerMaster;
            double value = uorValue / uorPerMaster;
            string label = "m";
            if (UnitFormat == DgnUnitFormat.SU)
            {
                value *= 1000;
                label = "mm";
            }
            NumberFormatInfo format = new NumberFormatInfo
            {
                NumberDecimalSeparator = DecimalSeparator.ToString(),
                NumberGroupSeparator = ThousandsSeparator.ToString(),
            };
            string text = value.ToString("N" + (int)Precision, format);
            return UnitLabelFlag ? text + label : text;
        }
    }
}
