/*
 * The same values as LinearEntityClippingMethod: Internal is 0 and External is 1.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum SurfaceEntityClippingMethod
    {
        Internal = 0,
        External = 1,
    }
}
