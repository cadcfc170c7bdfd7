using PavementMarkingToolsCore.Properties;

namespace PavementMarkingToolsCore
{
    /// <summary>
    /// The striping method chosen on the striping control (its method combo box: "Element and Points", "Draw
    /// Perpendicular", "Freeform Line" / "Freeform Arc", "Alignment"), or the saved method while no control is
    /// open, and the clearing of the picked element's data.
    /// </summary>
    public static class StripeUtility
    {
        private static string StripingMethod
        {
            get { return StripingPanel.Method() ?? Settings.Default.userStripingMethod ?? ""; }
        }

        private static bool Is(string method) => StripingMethod.IndexOf(method, StringComparison.OrdinalIgnoreCase) >= 0;

        public static bool StripingMethodAlignment => Is("Alignment");
        public static bool StripingMethodElementPoints => Is("Element");
        public static bool StripingMethodDrawPerpendicular => Is("Perpendicular");
        public static bool StripingMethodFreeform => Is("Freeform");

        /// <summary>Forgets the picked element and its start and end points.</summary>
        public static void ClearElementData()
        {
            Settings.Default.userStripeElementId = string.Empty;
            Settings.Default.userStripeStartPoint = string.Empty;
            Settings.Default.userStripeEndPoint = string.Empty;
        }
    }
}
