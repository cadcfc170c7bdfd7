/*
 * Each const string equals its own member name; because they are const, the values are compiled
 * into every caller.
 */
namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public static class CurveAdjustmentType
    {
        public const string PlanarTransition = "PlanarTransition";
        public const string ShortenTransition = "ShortenTransition";
        public const string SlideTransition = "SlideTransition";
        public const string ReverseCrownTransition = "ReverseCrownTransition";
        public const string Custom = "Custom";
    }
}
