// PlacementGuide's members its callers name and no file holds (099): SetFields, which SignPanel calls when the panel
// name changes (the fields the panel's cell holds, as FieldSetters finds them), and GetStationFromPoint, which
// GetStation calls: the station of the projected point in the add-in's station precision, formatted by the shared
// library's AlignmentUtility.
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.LinearGeometry;

namespace BraviLia
{
	internal static partial class PlacementGuide
	{
		public static void SetFields(SignPanel panel)
		{
			new FieldSetters().SetFields(panel);
		}

		private static string GetStationFromPoint(Alignment alignment, LinearPoint point)
		{
			return Common.AlignmentUtility.GetStationFromPoint(alignment, point, stationprecision);
		}
	}
}
