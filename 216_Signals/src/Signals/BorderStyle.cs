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
        // The names the label panel stores and reads for the same three borders.
        NONE = None,
        ROUNDED_RECTANGLE = Rectangle,
        CIRCLE = Oval,
    }
}
