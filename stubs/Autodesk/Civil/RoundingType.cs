// Stand-in for Autodesk.Civil.RoundingType: how ambient distances are rounded.
namespace Autodesk.Civil
{
    public enum RoundingType
    {
        Decimal = 0,
        Integer = 1,
        Truncate = 2,
    }
}
