/*
 * Holds one Civil 3D match line with its end points, station, alignment and a polyline. All fields
 * are public and set by callers, and the class has no logic.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;

namespace PELTELIN.Autodesk.Civil3D.QTOLibrary
{
public class MatchLineData
    {
     public MatchLine matchLine;
    public Point2d startPoint;	
    public Point2d endPoint;  
    public  double station;
    public Alignment alignment;
    public Polyline polyLine;

   public MatchLineData()
		{

		}	
    }
}
