// Stand-in for the host's COM text style lookup with its optional second argument
// (Bentley.Interop.MicroStationDGN.TextStyles.Find(Name, [Reserved])), as 193 calls it: the style of that name.
namespace Bentley.Interop.MicroStationDGN
{
    public static class TextStylesFind
    {
        public static TextStyle Find(this TextStyles styles, string Name, object Reserved)
        {
            return styles.Find(Name);
        }
    }
}
