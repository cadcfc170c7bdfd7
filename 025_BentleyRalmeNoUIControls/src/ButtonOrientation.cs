namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// The direction in which a navigation button lays out its buttons.
    /// </summary>
    public enum ButtonOrientation
    {
        ButtonVertical,
        ButtonHorizontal,
    }
}
