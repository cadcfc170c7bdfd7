/*
 * Internal is zero and External is one, the same values as SurfaceEntityClippingMethod.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum LinearEntityClippingMethod
    {
        Internal = 0,
        External = 1
    }
}
