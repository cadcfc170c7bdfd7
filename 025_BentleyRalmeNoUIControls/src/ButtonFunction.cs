namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// What a navigation button does. The value is also the index of its image in the navigation button's image list.
    /// </summary>
    public enum ButtonFunction
    {
        ButtonOk = 0,
        ButtonApply = 1,
        ButtonCancel = 2,
        ButtonNext = 3,
        ButtonBack = 4,
    }
}
