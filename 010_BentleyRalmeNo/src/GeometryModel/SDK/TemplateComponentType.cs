namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Kind of a template component.
    /// </summary>
    public enum TemplateComponentType
    {
        Simple = 0,
        Constrained = 1,
        Null = 2,
        EndCondition = 3,
        Overlay = 4,
    }
}
