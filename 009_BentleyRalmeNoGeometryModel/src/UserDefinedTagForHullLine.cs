namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Source user tags given to hull lines a rule adds to a terrain itself. They lie outside every DTMFeatureUserTagRange
    /// (whose bases are multiples of 10,000,000), so no terrain source's tag is ever one of them.
    /// </summary>
    public enum UserDefinedTagForHullLine : long
    {
        /// <summary>The boundary of a flow model's surface (the stroked hull of the analysed terrain).</summary>
        LINEARFLOWMODELBOUNDARY = 1,
    }
}
