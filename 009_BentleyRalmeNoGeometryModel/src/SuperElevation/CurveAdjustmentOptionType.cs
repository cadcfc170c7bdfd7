namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    // DEPRECATED FOR SHORTEN TRANSITION
    /// <summary>
    /// Called from CurveTransitionRule and from
    /// RDVariationRuleModelling Editor implementation Class
    /// </summary>
    public enum CurveAdjustmentOptionType
    {
        /// <summary>
        /// ReverseCurve is zero and so is the default.
        /// </summary>
        ReverseCurve = 0,
        CurveCurve = 1
    }
}
