namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Which children of a navigator object are asked for: those the explorer tree shows, or those a selection takes in.
    /// </summary>
    public enum ChildrenType
    {
        Explorer,
        Selection,
    }
}
