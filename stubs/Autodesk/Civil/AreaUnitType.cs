// Stand-in for Autodesk.Civil.AreaUnitType: the area units of the civil ambient settings (plural names and the
// singular names beside them, the same values). Feet and meters of DrawingUnitType are 30 and 2, which these avoid.
namespace Autodesk.Civil
{
    public enum AreaUnitType
    {
        Acres = 10,
        Hectares = 20,
        SquareFeet = 51,
        SquareMeters = 55,
        SquareKilometers = 56,
        SquareMiles = 60,
        SquareYards = 93,
        Acre = Acres,
        Hectare = Hectares,
        SquareFoot = SquareFeet,
        SquareMeter = SquareMeters,
        SquareKilometer = SquareKilometers,
        SquareMile = SquareMiles,
        SquareYard = SquareYards,
    }
}
