namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// A civil presentation filter's answer: the presentation filter's three values, with the same numbers.
    /// </summary>
    public enum CivilPresentationFilterReturnValue
    {
        Hide = 0,
        ReadOnly = 1,
        ReadWrite = 2,
    }
}
