namespace Bentley.RalmeNo.LinearGeometry.Regression
{
    /// <summary>
    /// An element of a best-fit (regression) chain: the first, a middle or the last element the algorithm fits.
    /// </summary>
    public abstract class MECElement
    {
    }
}
