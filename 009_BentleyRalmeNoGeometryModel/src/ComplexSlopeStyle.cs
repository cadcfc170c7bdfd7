namespace Bentley.RalmeNo.GeometryModel
{
    public enum ComplexSlopeStyle
    {
        // REMARK: changing the order among these items will break backwards compatibility
        // so appending is OK as long as no gaps are introduced.
        Constant = 1,
        /// <summary>
        /// Each value is the previous one plus one, starting at 1. SelectiveSlopeStyle reuses these
        /// exact numbers for its subset, so renumbering here would break that match.
        /// </summary>
        Variable = 2,
        Linear = 3,
        ReverseSymmetrical = 4,
        Spline = 5,
        ReverseCircular = 6,
        ReverseBiquadratic = 7,
        ReverseCubic = 8,
        SuperElevation = 9,
        Extension = 10
    }
}
