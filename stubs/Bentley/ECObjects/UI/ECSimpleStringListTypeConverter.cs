// Stand-in for the host's converter over a plain list of strings (Bentley.ECObjects.UI.ECSimpleStringListTypeConverter),
// the base of 005_BentleyRalmeNoDgn's font-name converter: a converter offering standard values.
namespace Bentley.ECObjects.UI
{
    public class ECSimpleStringListTypeConverter : ECBaseStandardValuesTypeConverter
    {
    }
}
