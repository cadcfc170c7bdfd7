/*
 * Gives a primitive readable and settable curve set information plus a string tag.
 */
namespace Bentley.RalmeNo.LinearGeometry
{
    public interface IPrimitive
    {
        CurveSetInfo CurveSetInfo { get; set; }
        string TagInComplex { get; set; }
    }
}
