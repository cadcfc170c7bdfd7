// Stand-in for the host's volume formatter (Bentley.DgnPlatformNET.VolumeFormatter): a volume in storage units (UOR^3) as text in
// the model's master units, to four decimals.
namespace Bentley.DgnPlatformNET
{
    public class VolumeFormatter
    {
        private readonly DgnModel model;

        public VolumeFormatter(DgnModel model)
        {
            this.model = model;
        }

        public string ToString(double value)
        {
            double uor = model == null ? 1 : model.Data.UorPerMaster;
            return (value / System.Math.Pow(uor, 3)).ToString("0.####", System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
