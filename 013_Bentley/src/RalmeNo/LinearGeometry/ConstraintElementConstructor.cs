namespace Bentley.RalmeNo.LinearGeometry
{
    using Bentley.GeometryNET;
    using Bentley.Cif.LinearGeometry;

    /// <summary>
    /// This is a utility class that helps with composing ConstraintElement objects. 
    /// </summary>
    public sealed unsafe partial class ConstraintElementConstructor
        {
        private ConstraintElementConstructor()
            {
            }
        }
}
