namespace Bentley.RalmeNo.GeometryModel
{
    /* DEPRECATED
     * IO communication trigger for a long profile, that when it is invoked the thru points
     * in the containing plane will be persisted to a file
     */

    public enum ProfileReporting
    {
        /// <summary>
        /// Values start at 1; None is 1, not zero.
        /// </summary>
        None = 1,
        Design = 2,
        All = 3,
        Selection = 4,
        FromPopUp = 5,
    }
}
