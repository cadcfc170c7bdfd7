/*
 * Two curve kinds numbered 1 and 2; zero names neither.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum CurveType
    {
        ReverseCurve = 1,
        CompoundCurve = 2,
    }
}
