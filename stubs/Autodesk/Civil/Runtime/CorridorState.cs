// Stand-in for Autodesk.Civil.Runtime.CorridorState: what the corridor engine hands a subassembly at each step
// (its parameters and targets, where it stands, and the points, links and shapes it makes) and the errors it
// records. The runner in stubs/acad (SUBASSEMBLY) fills and reads it.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.Runtime
{
    public class CorridorState
    {
        public CorridorMode Mode { get; set; } = CorridorMode.Layout;
        public CorridorLayoutModeDisplay LayoutModeDisplayType { get; set; }

        public ParamLongCollection ParamsLong { get; } = new ParamLongCollection();
        public ParamDoubleCollection ParamsDouble { get; } = new ParamDoubleCollection();
        public ParamStringCollection ParamsString { get; } = new ParamStringCollection();
        /// <summary>Text kept for the whole run (all stations), not per subassembly step.</summary>
        public ParamStringCollection ParamsStringGlobal { get; } = new ParamStringCollection();
        public ParamOffsetTargetCollection ParamsOffsetTarget { get; } = new ParamOffsetTargetCollection();
        public ParamElevationTargetCollection ParamsElevationTarget { get; } = new ParamElevationTargetCollection();
        public ParamSurfaceCollection ParamsSurface { get; } = new ParamSurfaceCollection();
        public ParamPointCollection ParamsPoint { get; } = new ParamPointCollection();

        public PointCollection Points { get; private set; } = new PointCollection();
        public LinkCollection Links { get; private set; } = new LinkCollection();
        public ShapeCollection Shapes { get; private set; } = new ShapeCollection();

        public ObjectId CurrentAlignmentId { get; set; }
        public ObjectId CurrentBaselineId { get; set; }
        public ObjectId CurrentAssemblyId { get; set; }
        public bool CurrentAlignmentIsOffsetAlignment { get; set; }
        public bool CurrentAssemblyOffsetIsFixed { get; set; }
        public double CurrentAssemblyFixedOffset { get; set; }
        public double CurrentAssemblyFixedElevation { get; set; }
        public double CurrentStation { get; set; }
        public double CurrentOffset { get; set; }
        public double CurrentElevation { get; set; }
        public double CurrentRegionStartStation { get; set; }
        public double CurrentRegionEndStation { get; set; }
        public string CurrentSubassemblyName { get; set; } = "";
        public string CurrentCorridorName { get; set; } = "";

        public List<CorridorErrorRecord> Errors { get; } = new List<CorridorErrorRecord>();

        public void RecordError(CorridorError error, CorridorErrorLevel level, string message, string source, bool allowRepeat)
        {
            var r = new CorridorErrorRecord(error, level, message, source);
            if (!allowRepeat && Errors.Exists(e => e.Error == error && e.Message == r.Message && e.Source == r.Source)) return;
            Errors.Add(r);
        }

        public void RecordError(CorridorError error, CorridorErrorLevel level, string message, string source) =>
            RecordError(error, level, message, source, true);

        public void RecordError(CorridorError error, string message, string source) =>
            RecordError(error, CorridorErrorLevel.Error, message, source, true);

        /// <summary>Starts a station: the points, links and shapes of the last one are dropped.</summary>
        public void ClearGeometry()
        {
            Points = new PointCollection();
            Links = new LinkCollection();
            Shapes = new ShapeCollection();
        }

        /// <summary>Follows a line from the origin across the alignment (to the right when searchRight), falling
        /// or rising by slope a unit, to where it meets the surface; the host's error when it meets none within
        /// a thousand units.</summary>
        public IPoint IntersectSurface(ObjectId surfaceId, ObjectId alignmentId, IPoint origin, bool searchRight, double slope)
        {
            var surface = surfaceId.GetObject(OpenMode.ForRead) as Surface
                ?? throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "Not a surface.");
            var alignment = alignmentId.GetObject(OpenMode.ForRead) as Alignment
                ?? throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "Not an alignment.");
            double dir = searchRight ? 1 : -1;
            Func<double, double> gap = d =>
            {
                double x = 0, y = 0;
                alignment.PointLocation(origin.Station, origin.Offset + dir * d, ref x, ref y);
                return origin.Elevation + slope * d - surface.FindElevationAtXY(x, y);
            };
            const double step = 0.5, reach = 1000;
            double d0 = 0, g0 = gap(0);
            for (double d1 = step; d1 <= reach; d1 += step)
            {
                double g1 = gap(d1);
                if (g0 == 0 || Math.Sign(g1) != Math.Sign(g0))
                {
                    double lo = d0, hi = d1;
                    for (int i = 0; i < 60 && g0 != 0; i++)
                    {
                        double mid = (lo + hi) / 2, gm = gap(mid);
                        if (Math.Sign(gm) == Math.Sign(g0)) { lo = mid; g0 = gm; } else hi = mid;
                    }
                    double d = g0 == 0 ? lo : (lo + hi) / 2;
                    return new PointInMem { Station = origin.Station, Offset = origin.Offset + dir * d, Elevation = origin.Elevation + slope * d };
                }
                d0 = d1; g0 = g1;
            }
            throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "The line does not meet the surface.");
        }
    }
}
