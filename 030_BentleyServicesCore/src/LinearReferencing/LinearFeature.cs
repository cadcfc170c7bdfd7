using Bentley.Services.Core.Geometry;

namespace Bentley.Services.Core.LinearReferencing
{
    /// <summary>A named feature (a road, a rail line) that locations are measured along: stations along its geometry.</summary>
    public class LinearFeature
    {
        public LinearFeature(string name, Polyline geometry)
        {
            Name = name;
            Geometry = geometry;
        }

        public string Name { get; }

        public Polyline Geometry { get; }

        public double Length
        {
            get { return Geometry.Length3D; }
        }
    }
}
