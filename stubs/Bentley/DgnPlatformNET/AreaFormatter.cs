// Stand-in for the host's area formatter (Bentley.DgnPlatformNET.AreaFormatter): an area in storage units (UOR^2) as text in
// the model's master units, to four decimals.
namespace Bentley.DgnPlatformNET
{
    public class AreaFormatter
    {
        private readonly DgnModel model;

        public AreaFormatter(DgnModel model)
        {
            this.model = model;
        }

        public string ToString(double value)
        {
            double uor = model == null ? 1 : model.Data.UorPerMaster;
            return (value / System.Math.Pow(uor, 2)).ToString("0.####", System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
