using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// Referenced by objects which override Z.Plan's profiled linear element implementation, such as LineString3ds, ProfileOnPlans and CompoundElements.
    /// </summary>
    public unsafe abstract partial class ProfiledElement : LinearElement
        {
        /// <summary>
        /// Protected constructor for use in derived clases where no initialization is to be performed.
        /// </summary>
        protected ProfiledElement()
            {
            }

        
        /// <summary>
        /// Checks if the Z value is defined at the given distance along the plan.
        /// </summary>
        /// <param name="distance">The distance along plan</param>
        /// <param name="ptToPtTolerance">distance along plan</param>
        /// <returns>True, if the Z value is defined at the distance</returns>
        [return: MarshalAs (UnmanagedType.U1)]
        public bool IsZDefinedAtDistance (double distance, double ptToPtTolerance)
            {
            // The tolerance is the point-to-point tolerance used near the ends of the profiled
            // range.
            return IBcLinearProfiledEl_IsZDefinedAtDistance (this.getProfiledLinearEl(), distance, ptToPtTolerance);
            }

        /// <summary>
        /// Determines if Z is defined at distance along with a default point to point tolerance.
        /// </summary>
        /// <param name="distance">distance along plan</param>
        /// <returns>True, if Z is defined the Z at the distance</returns>
        [return: MarshalAs (UnmanagedType.U1)]
        public bool IsZDefinedAtDistance (double distance)
            {
            return IsZDefinedAtDistance (distance, Base.__TOL__);
            }

        /// <summary>
        /// Returns the list of points at the specified Z.
        /// </summary>
        /// <param name="z"></param>
        /// <returns></returns>
        public LinearPointCollection GetPointsAtZ(double z)
            {
            return GetPointsAtZ (z, Base.__TOL__);
            }

        /// <summary>
        /// Gets a LinearPointCollection containing high or low points (or both).
        /// </summary>
        /// <param name="mode">Select high points, low points or both.</param>
        /// <param name="endPoints">Include end points of line, string, spiral and parabola.</param>
        /// <returns>Linear Point Collection</returns>
        public LinearPointCollection GetHighLowPoints(ProfileHighLowPointMode mode, [MarshalAs(UnmanagedType.U1)] bool endPoints)
        {
            return GetHighLowPoints(mode, endPoints, Base.__TOL__);
        }


        /// <summary>
        /// Sets the points of the Z-line to a new value. The new points must have the same plan distances as the existing points in the Z-line (so, only the Z values can change).  
        /// If you need to change the plan distances of a Z-line, use the ConvertToLinearPointCollection method to get a list of the points, adjust these points, then pass them into this method (in the case of compounds, use "StrokeByStep" to get a list of points to manipulate).  Pass in an array of LinearPoints. If the given array doesn't contain all the points in the current array, you must first call one of the 
        /// Strokes method to create a LinearPointCollection, manipulate the points in the collection, then pass the points back in here.
        /// </summary>
        /// <param name="points">An array of LinearPoints defining the new Z-line</param>
        /// <param name="ptToPtTolerance">Point to point tolerance</param>
        public void SetPointsZ (LinearPointCollection points, double ptToPtTolerance)
            {
            IBcLinearElPointArray* bcPts = points.GetNativePointArray();
            // The new points must keep the existing plan distances; only their Z values are
            // applied to the Z-line.
            IBcLinearProfiledEl_SetPointsZ (this.getProfiledLinearEl(), bcPts, ptToPtTolerance);
            }

        /// <summary>
        /// Sets the points of the Z-line to a new value. The new points must have the same plan distances as the existing points in the Z-line (so, only the Z values can change).  
        /// If you need to change the plan distances of a Z-line, use the ConvertToLinearPointCollection method to get a list of the points, adjust these points, then pass them into this method (in the case of compounds, use "StrokeByStep" to get a list of points to manipulate).  Pass in an array of LinearPoints. If the given array doesn't contain all the points in the current array, you must first call one of the 
        /// Strokes method to create a LinearPointCollection, manipulate the points in the collection, then pass the points back in here.
        /// </summary>
        /// <param name="points">An array of LinearPoints defining the new Z-line</param>
        public void SetPointsZ (LinearPointCollection points)
            {
            SetPointsZ (points, Base.__TOL__);
            }

        /// <summary>
        /// Strokes the "LinearElement" and returns profile points
        /// </summary>
        /// <param name="linearStroke"></param>
        /// <param name="curveStroke"></param>
        /// <param name="profileStroke"></param>
        /// <returns></returns>
        public LinearPointCollection GetLinearPointCollection (double linearStroke, double curveStroke, double profileStroke)
            {
            // Sampling starts with equal-distance steps, which chord stroking then refines on
            // curves. A stroke value of zero or less skips that refinement.
            LinearPointCollection lpc = StrokeByStep (linearStroke, StrokingByStepMethod.EqualDistance);
            if (curveStroke > 0.0)
                lpc = StrokeByChord (curveStroke, lpc);
            if (profileStroke > 0.0)
                StrokeByProfileChord (profileStroke, lpc);
            // The stroked points are written back as the element's Z-line before they are
            // returned.
            SetPointsZ (lpc, Base.__TOL__);
            return lpc;
            }

        /// <summary>
        /// Returns profile points based on point selection option
        /// </summary>
        /// <param name="pointSelection"></param>
        /// <param name="linearStroking"></param>
        /// <param name="curveStroking"></param>
        /// <param name="profileStroke"></param>
        /// <returns></returns>
        public LinearPointCollection GetLinearPointCollectionByProfile (PointSelectionOption pointSelection, double linearStroking, double curveStroking, double profileStroke)
            {
            // An unlisted option leaves this null, and null is then passed on to SetPointsZ.
            LinearPointCollection linearPoints = null;
            switch (pointSelection)
                {
                case PointSelectionOption.All:
                linearPoints = StrokeByStep(linearStroking, StrokingByStepMethod.EqualDistance);
                if (curveStroking > 0.0)
                linearPoints = StrokeByChord(curveStroking, linearPoints);
                if (profileStroke > 0.0)
                StrokeByProfileChord (profileStroke, linearPoints);
                break;
                case PointSelectionOption.Vertices:
                linearPoints = StrokeByEndPoints();
                break;
                case PointSelectionOption.Ends:
                // Ends samples only the start and the full plan length, so exactly two points are
                // produced.
                linearPoints = StrokeByDistances(new double[] { 0.0, PlanDefinition.Length });
                break;
                }
            SetPointsZ(linearPoints, Base.__TOL__);
            return linearPoints;
            }
        }
    }
