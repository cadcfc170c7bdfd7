namespace Signals
{
    /// <summary>
    /// The label border drawn around each pay-item line.
    /// </summary>
    public enum BorderStyle
    {
        None = 0,
        Rectangle = 1,
        Oval = 2,
    }
}
