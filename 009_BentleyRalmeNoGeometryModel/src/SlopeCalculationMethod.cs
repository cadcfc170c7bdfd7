/*
 * An internal enum of three methods from 0 to 2; Simple is the default.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    internal enum SlopeCalculationMethod
    {
        Simple = 0,
        Method1 = 1,
        Method2 = 2,
    }
}
