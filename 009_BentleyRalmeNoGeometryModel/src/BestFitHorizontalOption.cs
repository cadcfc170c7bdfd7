/*
 * Three best-fit choices numbered 1 to 3; zero matches no member.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum BestFitHorizontalOption
    {
        MultiElementBestFit = 1,
        SingleElementBestFit = 2,
        BestFitByEdges = 3,
    }
}
