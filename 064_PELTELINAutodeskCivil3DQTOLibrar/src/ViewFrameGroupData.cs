/*
 * Holds one view frame group with its id, names and the per-frame and per-match-line data gathered
 * under it. The class has no logic.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;
using Autodesk.Civil.DatabaseServices;

namespace PELTELIN.Autodesk.Civil3D.QTOLibrary
{
	public class ViewFrameGroupData
	{
		public ObjectId viewFrameGroupId;
		public string alignmentName {get;set;} = "";
		public ViewFrameGroup viewFrameGroup;
		public string viewFrameGroupName {get;set;} = "";
		/// <summary>
		/// Both lists start empty rather than null, so callers can add to them at once.
		/// </summary>
		public List<ViewFrameData> viewFrameDataList = new List<ViewFrameData>();
		public List<MatchLineData> matchLineDataList = new List<MatchLineData>();

		public ViewFrameGroupData()
		{
			
		}
	}
}
