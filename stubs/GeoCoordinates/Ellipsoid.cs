// Stand-in for the host's ellipsoid (Bentley.GeoCoordinatesNET.Ellipsoid), known by its key name.
namespace Bentley.GeoCoordinatesNET
{
    public class Ellipsoid
    {
        public Ellipsoid(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
