/*
 * Plan coordinate pair, where NaN in either field means not yet resolved.
 */
namespace ORDGeotechnicalTools
{
    class NorthingEasting
    {
        public double northing = double.NaN;
        public double easting = double.NaN;
    }
}
