/*
 * Holds one view frame with its group name, sheet number, station range, alignment, outline and
 * clipping shapes, vertex list, neighbouring match lines and pay-item object ids. All of it is
 * public state set by callers.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;

namespace PELTELIN.Autodesk.Civil3D.QTOLibrary
{
  public class ViewFrameData
  {
    /// <summary>
    /// Both names default to empty strings rather than null.
    /// </summary>
    public string viewFrameGroupName { get; set; } = "";
    public string sheetNumber {get;set;} = "";
    public ViewFrame viewFrame;
    public double startStation;
    public double endStation;
    public Alignment alignment;
    public Polyline polyLine;
    public Polyline clippingPolyLine;
    public MPolygon clippingPolygon;
    public List<Point2d> viewFrameVerticeList = new List<Point2d>();
    /// <summary>
    /// Both match line slots start as empty objects, so a caller can set their fields without
    /// creating them first.
    /// </summary>
    public MatchLineData leadingMatchLine = new MatchLineData();
    public MatchLineData trailingMatchLine = new MatchLineData();
    public ObjectIdCollection payitemObjectIds = new ObjectIdCollection();

    public ViewFrameData(){
    
  }
}
}
