// Stand-in for the host's COM active angle (Settings.Angle, radians; 216_Signals turns its signal cells by it): the host's
// active angle (kept in degrees, as "active angle" sets it).
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Settings
    {
        public double Angle
        {
            get { return Bentley.Host.ActiveSettings.Angle * System.Math.PI / 180; }
            set { Bentley.Host.ActiveSettings.Angle = value * 180 / System.Math.PI; }
        }
    }
}
