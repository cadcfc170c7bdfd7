namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The tolerances the rules compare small radii, distances and directions with.
    /// </summary>
    internal static class Precision
    {
        public const double OneHundredth = 1.0e-2;
        public const double OneThousandth = 1.0e-3;
        /// <summary>One hundred-millionth.</summary>
        public const double OneHundredMillion = 1.0e-8;
    }
}
