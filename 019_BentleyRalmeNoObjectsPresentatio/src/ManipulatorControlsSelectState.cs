namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// How a manipulator control's sprite is drawn: not selected, selected, or selected and locked.
    /// </summary>
    public enum ManipulatorControlsSelectState
    {
        None,
        Normal,
        Locked,
    }
}
