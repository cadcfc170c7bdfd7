// Stand-in for the host's COM geographic coordinate system (Bentley.Interop.MicroStationDGN.GeographicCoordinateSystem):
// a coordinate system known by its key name.
namespace Bentley.Interop.MicroStationDGN
{
    public class GeographicCoordinateSystem
    {
        internal GeographicCoordinateSystem(string keyName)
        {
            KeyName = keyName ?? string.Empty;
        }

        public string KeyName { get; }

        /// <summary>The system's name (its key name).</summary>
        public string Name
        {
            get { return KeyName; }
        }
    }
}
