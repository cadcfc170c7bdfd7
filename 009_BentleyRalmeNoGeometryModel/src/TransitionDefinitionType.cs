/*
 * Simple is zero and DoubleSpiral is one; an unset value means Simple.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum TransitionDefinitionType
    {
        Simple = 0,   // Tangent
        DoubleSpiral = 1
    }
}
