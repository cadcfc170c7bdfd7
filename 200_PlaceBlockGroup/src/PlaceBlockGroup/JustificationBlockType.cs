/*
 * Lowercases the saved justification cell setting and tests it for the substrings upstream and
 * downstream; both flags can be true at once.
 */
namespace PlaceBlockGroup
{
    public static class JustificationBlockType
    {
        public static bool IsUpstreamBlock => Properties.Settings.Default.userJustificationCell.ToLower().Contains("upstream");
        public static bool IsDownstreamBlock => Properties.Settings.Default.userJustificationCell.ToLower().Contains("downstream");
    }
}
