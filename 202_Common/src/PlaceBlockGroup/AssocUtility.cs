using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Schema;

namespace PlaceBlockGroup
{
    /// <summary>
    /// The alignment association of placed elements: the alignment name an element's item type records (the
    /// "Alignment" property itself: AssocUtility.Property.cs, which 197_PavementMarkingTool also compiles).
    /// </summary>
    internal static partial class AssocUtility
    {
        /// <summary>The alignment placed elements are associated with: the selected alignment while association is on,
        /// else none.</summary>
        public static string AssocAlignmentName
        {
            get { return Properties.Settings.Default.userAssocAlignment ? Properties.Settings.Default.userSelectedAlignment ?? string.Empty : string.Empty; }
        }
    }
}
