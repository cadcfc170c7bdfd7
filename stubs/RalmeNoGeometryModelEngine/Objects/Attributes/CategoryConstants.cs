// Stand-in for the civil engine's CategoryConstants (Bentley.RalmeNo.Objects.Attributes): the category names of
// UIMethodAttribute. Only the one the geometry model (009) names.
namespace Bentley.RalmeNo.Objects.Attributes
{
    public static class CategoryConstants
    {
        public const string Creation = "Creation";
    }
}
