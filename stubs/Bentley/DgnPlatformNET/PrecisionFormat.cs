// Stand-in for the host's precision of a formatted number (Bentley.DgnPlatformNET.PrecisionFormat): whole numbers, then one
// value per further decimal place (DecimalWhole + n shows n decimals).
namespace Bentley.DgnPlatformNET
{
    public enum PrecisionFormat
    {
        DecimalWhole = 0,
        Decimal1Place = 1,
        Decimal2Places = 2,
        Decimal3Places = 3,
        Decimal4Places = 4,
        Decimal5Places = 5,
        Decimal6Places = 6,
        Decimal7Places = 7,
        Decimal8Places = 8,
    }
}
