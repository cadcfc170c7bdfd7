/*
 * Lowercases the saved justification edge setting and tests it for the substrings upstream, origin
 * and downstream. The flags are independent, so more than one may be true.
 */
namespace PlaceBlockGroup
{
    public static class JustificationEdgeType
    {
        public static bool IsUpstreamEdge => Properties.Settings.Default.userJustificationEdge.ToLower().Contains("upstream");
        public static bool IsOrigin => Properties.Settings.Default.userJustificationEdge.ToLower().Contains("origin");
        public static bool IsDownstreamEdge => Properties.Settings.Default.userJustificationEdge.ToLower().Contains("downstream");
    }
}
