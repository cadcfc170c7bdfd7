/*
 * Four choices numbered 1 to 4; the default zero is unnamed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum BestFitProfileOption
    {
        Deplicated = 1,
        Advanced = 2,
        MultiElementBestFit = 3,
        SingleElementBestFit = 4
    }
}
