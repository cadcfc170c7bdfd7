namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// The work of an in-place action: done on the object of that key in that object space.
    /// </summary>
    public delegate void ActionFunction(IObjectSpace objectSpace, ObjectKey ecKey);
}
