/*
 * Gives the project its own subtype of the geometry library's key station point, passing all four
 * constructor arguments unchanged to the base class.
 */
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.SDK;
using KeyStationPoint = Bentley.RalmeNo.GeometryModel.KeyStationPoint;

namespace ORDGeotechnicalTools
{
    internal class PELTELINEventPoint : KeyStationPoint
    {
        public PELTELINEventPoint(double pointValueXorStation, double pointValueYorOffset, string description, KeyStationMethod method) : base(pointValueXorStation, pointValueYorOffset, description, method)
        {
        }
    }
}
