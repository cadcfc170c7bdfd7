using System;
using System.Collections.Generic;
using System.Xml;
using System.Globalization;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
  /// <summary>
  /// This class represents a sight visibility line element.  The parameter callback that calculates the display 
  /// uses rule params for the driving horizontal, driving vertical(PI, OI, etc...), curve rule, and spiral rule.
  /// </summary>
  public class SightVisibilitySectionNamedEntity : FeaturizedEntity
  {
    #region OBJECT_CREATION_STUFF

    #region PRIVATE_VARIABLES
    /// <summary>
    /// Sentinel Z for a position that could not be draped. Callers compare it exactly, so it must
    /// be assigned only from this constant.
    /// </summary>
    private const double ELEVATION_NOT_FOUND = double.MinValue;

    private IObjectHolder m_threeDspace = new ObjectHolder();
    private IObjectHolder m_centerlineRefAlignmentHolder = new ObjectHolder();
    private IObjectHolder m_eyeRefAlignmentHolder = new ObjectHolder();
    private IObjectHolder m_objectRefAlignmentHolder = new ObjectHolder();
    private IObjectHolder m_surfaceHolder = new ObjectHolder();
    private IObjectHolder m_designSurfaceHolder = new ObjectHolder();
    private string m_xmlFragment = string.Empty;

    // sight line storage locations/counters
    private List<SightVisibilityLine> m_sightLines = new List<SightVisibilityLine>();

    // driving rule storage
    private List<FrenchBrakingCoefficient> m_frenchBrakingCoefficients = new List<FrenchBrakingCoefficient>();

    // per meter value based on unit system
    private double m_masterPerMeter = 1.0;
    private bool m_isMetric = true;

    // fields to toggle the sight lines displayed on draw
    private SightLineDisplayFlags m_sightLineDisplayFlag;
    private bool m_displaySelectedSightLines;

    // some metrics counters
    private int m_touchCount;
    #endregion

    /// <summary>
    /// Protected ctor for TrueDomainAL to use when creating the persistence instance.
    /// </summary>
    protected SightVisibilitySectionNamedEntity() : base(false)
    {
    }

    /// <summary>
    /// Creates a SightVisibilitySectionNamedEntity object
    /// </summary>
    /// <returns>The new object</returns>
    internal static SightVisibilitySectionNamedEntity Create()
    {
      return new SightVisibilitySectionNamedEntity();
    }

    /// <summary>
    /// Constructor used by the factory when creating a new geometry instance.
    /// </summary>
    /// <param name="civilModel">Civil model.</param>
    internal SightVisibilitySectionNamedEntity(CivilModel civilModel,
      GeometricSpace threeDspace,
      SurfaceEntity surfaceRef,
      SurfaceEntity designSurfaceRef,
      LinearEntity2dInPlan centerLineRefAlign,
      LinearEntity2dInPlan eyeRefAlign,
      LinearEntity2dInPlan objectRefAlign) : base(false)
    {
      m_threeDspace.ObjectReference = threeDspace;
      m_centerlineRefAlignmentHolder.ObjectReference = centerLineRefAlign;
      m_eyeRefAlignmentHolder.ObjectReference = eyeRefAlign;
      m_objectRefAlignmentHolder.ObjectReference = objectRefAlign;
      m_surfaceHolder.ObjectReference = surfaceRef;
      m_designSurfaceHolder.ObjectReference = designSurfaceRef;
      m_displaySelectedSightLines = false;
      // All line types are displayed by default.
      ALLSIGHTLINES = true;
    }
    #endregion

    #region PRIVATE_INTERNAL_SECTION

    #region PRIVATE_PROPERTIES

    internal IObjectHolder ThreeDspaceHolder
    {
      get { return this.m_threeDspace; }
      set { this.m_threeDspace = value; }
    }

    internal IObjectHolder SurfaceHolder
    {
      get { return this.m_surfaceHolder; }
      set { this.m_surfaceHolder = value; }
    }

    internal IObjectHolder DesignSurfaceHolder
    {
      get { return this.m_designSurfaceHolder; }
      set { this.m_designSurfaceHolder = value; }
    }

    internal IObjectHolder CenterlineLinearEntityHolder
    {
      get { return this.m_centerlineRefAlignmentHolder; }
      set { this.m_centerlineRefAlignmentHolder = value; }
    }

    internal IObjectHolder EyePositionLinearEntityHolder
    {
      get { return this.m_eyeRefAlignmentHolder; }
      set { this.m_eyeRefAlignmentHolder = value; }
    }

    internal IObjectHolder ObjectPositionLinearEntityHolder
    {
      get { return this.m_objectRefAlignmentHolder; }
      set { this.m_objectRefAlignmentHolder = value; }
    }

    internal int TouchCount
    {
      get { return m_touchCount; }
      set { m_touchCount = value; }
    }
    #endregion

    #region OPTIONAL_DISPLAYED_PROPERTIES
    /// <summary>
    /// The type of sight line flag
    /// </summary>
    public SightLineDisplayFlags SightLineDisplayFlag
    {
      get { return m_sightLineDisplayFlag; }
      set { m_sightLineDisplayFlag = value; }
    }
    /// <summary>
    /// Used to determine all types of sight lines are on
    /// </summary>
    public bool ALLSIGHTLINES
    {
      get
      {
        // True only when all three display bits are set; clearing ALLSIGHTLINES clears all three.
        return (m_sightLineDisplayFlag & SightLineDisplayFlags.SV_ALL) == SightLineDisplayFlags.SV_ALL ? true : false;
      }
      set
      {
        if (value == true)
        {
          this.SightLineDisplayFlag |= SightLineDisplayFlags.SV_ALL;
        }
        else
        {
          this.SightLineDisplayFlag &= ~(SightLineDisplayFlags.SV_ALL);
        }
      }
    }
    /// <summary>
    /// Used to determine if Desirable sight line is on
    /// </summary>
    public bool DESIRED
    {
      get
      {
        return (m_sightLineDisplayFlag & SightLineDisplayFlags.SV_DESIRED) == SightLineDisplayFlags.SV_DESIRED ? true : false;
      }
      set
      {
        if (value == true)
        {
          this.SightLineDisplayFlag |= SightLineDisplayFlags.SV_DESIRED;
        }
        else
        {
          this.SightLineDisplayFlag &= ~(SightLineDisplayFlags.SV_DESIRED);
        }
      }
    }
    /// <summary>
    /// Used to determine if Relaxed sight line is on
    /// </summary>
    public bool RELAXED
    {
      get
      {
        return (m_sightLineDisplayFlag & SightLineDisplayFlags.SV_RELAXED) == SightLineDisplayFlags.SV_RELAXED ? true : false;
      }
      set
      {
        if (value == true)
        {
          this.SightLineDisplayFlag |= SightLineDisplayFlags.SV_RELAXED;
        }
        else
        {
          this.SightLineDisplayFlag &= ~(SightLineDisplayFlags.SV_RELAXED);
        }
      }
    }
    /// <summary>
    /// Used to determine if Unacceptable sight line is on
    /// </summary>
    public bool UNACCEPTABLE
    {
      get
      {
        return (m_sightLineDisplayFlag & SightLineDisplayFlags.SV_UNACCEPTABLE) == SightLineDisplayFlags.SV_UNACCEPTABLE ? true : false;
      }
      set
      {
        if (value == true)
        {
          this.SightLineDisplayFlag |= SightLineDisplayFlags.SV_UNACCEPTABLE;
        }
        else
        {
          this.SightLineDisplayFlag &= ~(SightLineDisplayFlags.SV_UNACCEPTABLE);
        }
      }
    }
    /// <summary>
    /// The geometry model passed in that is modified by the rule whenever our lower mapped entity object changes.
    /// </summary>
    public GeometricSpace ThreeDspace
    {
      get { return (GeometricSpace)m_threeDspace.ObjectReference; }
    }

    /// <summary>
    /// The XML fragment that stores sight lines
    /// </summary>
    public string XmlFragment
    {
      get { return this.m_xmlFragment; }
      set { this.m_xmlFragment = value; }
    }

    /// <summary>
    /// The reference surface
    /// </summary>
    public SurfaceEntity ReferenceSurface
    {
      get { return this.m_surfaceHolder.ObjectReference as SurfaceEntity; }
      internal set
      {
        m_surfaceHolder.ObjectReference = value;
      }
    }
    /// <summary>
    /// The reference design surface
    /// </summary>
    public SurfaceEntity ReferenceDesignSurface
    {
      get { return this.m_designSurfaceHolder.ObjectReference as SurfaceEntity; }
      internal set
      {
        m_designSurfaceHolder.ObjectReference = value;
      }
    }

    /// <summary>
    /// The reference horizontal
    /// </summary>
    public LinearEntity2dInPlan ReferenceHorizontal
    {
      get { return this.CenterlineLinearEntityHolder.ObjectReference as LinearEntity2dInPlan; }
      internal set
      {
        CenterlineLinearEntityHolder.ObjectReference = value;
      }
    }

    /// <summary>
    /// The eye reference horizontal
    /// </summary>
    public LinearEntity2dInPlan EyePositionReferenceHorizontal
    {
      get { return this.EyePositionLinearEntityHolder.ObjectReference as LinearEntity2dInPlan; }
      internal set
      {
        EyePositionLinearEntityHolder.ObjectReference = value;
      }
    }

    /// <summary>
    /// The object reference horizontal
    /// </summary>
    public LinearEntity2dInPlan ObjectPositionReferenceHorizontal
    {
      get { return this.ObjectPositionLinearEntityHolder.ObjectReference as LinearEntity2dInPlan; }
      internal set
      {
        ObjectPositionLinearEntityHolder.ObjectReference = value;
      }
    }
    /// <summary>
    /// the SSD rule data
    /// </summary>
    public SightVisibilitySectionNamedEntityRule SightVisibilitySectionDrivingRule
    {
      get { return this.DrivingRule as SightVisibilitySectionNamedEntityRule; }
    }

    /// <summary>
    /// Used to determine if selected sight lines should be displayed
    /// </summary>
    public bool DisplaySelectedSightLines
    {
      get { return this.m_displaySelectedSightLines; }
      set { this.m_displaySelectedSightLines = value; }
    }

    /// <summary>
    /// Populate the sight lines from the XML fragment if the list is empty, returning the up to date list after load
    /// </summary>
    /// <returns></returns>
    public List<SightVisibilityLine> GetSightLines()
    {
      // Loads from the fragment only while the list is empty. Once lines exist, the fragment is
      // not read again until the list is emptied.
      if (m_sightLines.Count < 1)
      {
        this.PopulateSightLinesFromXmlFrag();
      }
      return m_sightLines;
    }

    /// <summary>
    /// The coefficients used by the French equation
    /// </summary>
    internal List<FrenchBrakingCoefficient> FrenchBrakingCoefficients
    {
      get { return m_frenchBrakingCoefficients; }
      set { m_frenchBrakingCoefficients = value; }
    }
    #endregion

    #region STATIC_HELPERS
    internal List<FrenchBrakingCoefficient> PopulateFrenchBrakingCoefficients()
    {
      // Entries must stay in ascending speed order for the bracket search. Each call appends
      // without clearing, so repeated runs add another ascending run after the first, and the
      // search matches the first run.
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 30.0, BrakingCoefficient = 0.46 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 40.0, BrakingCoefficient = 0.46 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 50.0, BrakingCoefficient = 0.46 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 60.0, BrakingCoefficient = 0.45 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 70.0, BrakingCoefficient = 0.44 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 80.0, BrakingCoefficient = 0.42 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 90.0, BrakingCoefficient = 0.4 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 100.0, BrakingCoefficient = 0.38 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 110.0, BrakingCoefficient = 0.36 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 120.0, BrakingCoefficient = 0.34 });
      this.m_frenchBrakingCoefficients.Add(new FrenchBrakingCoefficient() { Speed = 130.0, BrakingCoefficient = 0.32 });
      return this.m_frenchBrakingCoefficients;
    }

    /// <summary>
    /// For values that do not exist in the table, interpolates between the neighbouring entries.
    /// </summary>
    /// <param name="coeffs">The coefficeint lookup table</param>
    /// <param name="speed">The speed to find</param>
    /// <returns></returns>
    internal double FindCoeffForSpeed(List<FrenchBrakingCoefficient> coeffs, double speed)
    {
      int lastIndex = 0;
      FrenchBrakingCoefficient foundBrakingCoeff = this.LookupFrenchBrakingCoeffFromSpeed(coeffs, speed, ref lastIndex);
      if (null != foundBrakingCoeff)
      {
        FrenchBrakingCoefficient secondValue = null;
        // Linear interpolation toward the next entry. Example: speed 65 between 60 (0.45) and 70
        // (0.44) gives 0.45 + (-0.01 × 5 / 10) = 0.445.
        if ((lastIndex + 1) < coeffs.Count)
        {
          secondValue = coeffs[lastIndex + 1];
        }
        double s1 = foundBrakingCoeff.Speed;
        double f1 = foundBrakingCoeff.BrakingCoefficient;
        if (null != secondValue)
        {
          double s2 = secondValue.Speed;
          double f2 = secondValue.BrakingCoefficient;
          double diff1 = speed - s1; // difference between actual value and found value
          double range = s2 - s1; // range to adjust within
          //(f2 − f1) * (x − x1 ) / (x2 − x1) = estimate value for f(x)
          double fx = (f2 - f1) * (diff1) / (range);
          return f1 + fx;
        }
        else {
          // At the last entry there is no neighbour, so its coefficient is used unchanged.
          return foundBrakingCoeff.BrakingCoefficient;
        }
      }
      // 0.0 only when the table is empty.
      return 0.0;
    }
    /// <summary>
    /// Find the braking coefficient based on speed
    /// </summary>
    /// <param name="coeffs">The FrenchBrakingCoefficients in the table</param>
    /// <param name="speed">The speed to search with</param>
    /// <param name="startIndex">Where the next search should start</param>
    /// <returns></returns>
    internal FrenchBrakingCoefficient LookupFrenchBrakingCoeffFromSpeed(List<FrenchBrakingCoefficient> coeffs, 
      double speed, ref int startIndex)
    {
      // Searches for the bracket where current speed (less tolerance) <= speed < next speed.
      // startIndex is both where the scan begins and, on return, the index of the found entry.
      for (int i = startIndex; i < coeffs.Count - 1; i++)
      {
        FrenchBrakingCoefficient currentBC = coeffs[i];
        FrenchBrakingCoefficient nextBC = coeffs[i + 1];
        if (speed > (currentBC.Speed - ComparisonHelpers.STATION_TOLERANCE) && speed < nextBC.Speed)
        {
          startIndex = i;
          return currentBC;
        }
      }

      // This will be for speeds above the max speed on the chart and below the first element
      if (coeffs.Count > 0)
      {
        startIndex = coeffs.Count - 1;
        return coeffs[startIndex];
      }
      return null;
    }
    /// <summary>
    /// Touch the object to increment the touch count
    /// </summary>
    public void Touch()
    {
      m_touchCount++;
    }

    /// <summary>
    /// Calculate the position of the eye or the object for the sight distance calculations and analysis
    /// </summary>
    /// <param name="isOnExtension">If the sight line targets a station that is outside the horizontal</param>
    /// <param name="distanceAlongRefPath">The distance along the horizontal at the current station</param>
    /// <param name="referenceHorizontal">The CL horizontal</param>
    /// <param name="positionReferenceHorizontal">The reference horizontal that could be different from the CL horizontal</param>
    /// <param name="designSurface">The design surface used to drape the result point to for elevation</param>
    /// <param name="positionHeight">The height of the eye or object (from CL and possibly target alignment if set different from CL horizontal)</param>
    /// <param name="positionOffset">The offset of the eye or object (from CL horizontal only) Positive is to Left and Negative is to Right of the passed in reference horizontal.</param>
    /// <param name="direction">The direction</param>
    /// <returns></returns>
    public static DPoint3d CalculatePosition(ref bool isOnExtension, double distanceAlongRefPath,
      LinearEntity2dInPlan referenceHorizontal,
      LinearEntity2dInPlan positionReferenceHorizontal,
      SurfaceElement designSurface,
      DistanceEntry positionHeight,
      SignedDistanceEntry positionOffset,
      VisibilityDirection direction)
    {
      DPoint3d position = new DPoint3d();
      bool isSameAlign = false;

      // the final calculated point is draped to the design surface; if the design surface is null the z is set to a constant
      LinearEntity2dInPlan positionHorizontal = positionReferenceHorizontal;
      // A missing position horizontal, or one equal to the centerline, means the station is used
      // directly with no projection.
      if (null == positionHorizontal || positionHorizontal == referenceHorizontal)
      {
        isSameAlign = true;
        if (null == positionHorizontal)
        {
          positionHorizontal = referenceHorizontal;
        }
      }
      double distanceAlongPosition = 0.0;
      // if this calculation is run with different horizontals project onto the position horizontal
      if (!isSameAlign)
      {
        // The centerline point at zero offset is projected square onto the position horizontal. A
        // projection falling past either end marks the position as on extension and returns an
        // unset point.
        LinearPoint refPosition = referenceHorizontal.BaseGeometry.GetPointAtDistanceOffset(distanceAlongRefPath,
          0.0);
        LinearPoint objPosition = Helpers.ProjectFromPointOrthoToElement(refPosition.Coordinates,
          referenceHorizontal.BaseGeometry,
          positionHorizontal.Geometry);
        if (objPosition.IsOnExtension)
        {
          isOnExtension = true;
          return position;
        }
        distanceAlongPosition = objPosition.DistanceAlong;
      }
      else
      {
        distanceAlongPosition = distanceAlongRefPath;
      }

      if (direction == VisibilityDirection.Forward)
      {
        position = positionHorizontal.BaseGeometry.GetPointAtDistanceOffset(distanceAlongPosition,
          positionOffset.Value).Coordinates;
      }
      else
      {
        // The offset is negated in reverse so that a positive offset stays on the driver's left
        // relative to the travel direction.
        position = positionHorizontal.BaseGeometry.GetPointAtDistanceOffset(distanceAlongPosition,
          (-1.0) * positionOffset.Value).Coordinates;
      }

      if (null != designSurface)
      {
        DrapedPoint elev = designSurface.DrapePointLinear(position);
        // Only drapes that land on a triangle or its edge or vertex give an elevation. Any other
        // code leaves Z at the ELEVATION_NOT_FOUND sentinel, which callers test with an exact
        // Equals.
        if (elev.Code == DTMDrapedPointCode.PointOrSide ||
            elev.Code == DTMDrapedPointCode.Triangle)
        {
          position.Z = elev.Coordinates.Z + positionHeight.Value;
        }
        else
        {
          position.Z = ELEVATION_NOT_FOUND;
        }
      }
      else
      {
        position.Z = ELEVATION_NOT_FOUND;
      }

      return position;
    }

    /// <summary>
    /// Calculate the position of the position of the eye or the object for the sight distance calculations and analysis.
    /// This function is intended to calculate the position of a subgrade intersecting an existing surface.
    /// </summary>
    /// <param name="positionXY">The eye or or object position as a DPoint3d without a valid Z value.</param>
    /// <param name="positionHeight">The height of the eye or object (from CL and possibly target alignment if set different from CL horizontal)</param>
    /// <param name="designSurface">The design surface used to drape the result point to for elevation</param>
    /// <param name="existingSurface">The existing surface draped to for elevation if the design surface does not intersect the position.</param>
    /// <returns></returns>
    public static DPoint3d CalculatePosition(DPoint3d positionXY,
      DistanceEntry positionHeight,
      SurfaceElement designSurface,
      SurfaceElement existingSurface)
    {
      DPoint3d position = new DPoint3d(positionXY);

      position.Z = ELEVATION_NOT_FOUND;
      if (null != designSurface)
      {
        DrapedPoint elev = designSurface.DrapePointLinear(position);
        if (elev.Code == DTMDrapedPointCode.PointOrSide ||
            elev.Code == DTMDrapedPointCode.Triangle)
        {
          position.Z = elev.Coordinates.Z + positionHeight.Value;
          return position;
        }
      }
      // The existing surface is tried only when it is a different object, so the same surface is
      // not draped twice.
      if (designSurface != existingSurface)
      {
        if (null != existingSurface)
        {
          DrapedPoint elev = existingSurface.DrapePointLinear(position);
          if (elev.Code == DTMDrapedPointCode.PointOrSide ||
              elev.Code == DTMDrapedPointCode.Triangle)
          {
            position.Z = elev.Coordinates.Z + positionHeight.Value;
            return position;
          }
        }
      }

      return position;
    }

    /// <summary>
    /// Add a sight line to the list to keep track of it and be able the get the sight lines after they are calculated 
    /// </summary>
    /// <param name="sightLine">The sight line.</param>
    internal void AddSightLineToList(SightVisibilityLine sightLine)
    {
      m_sightLines.Add(sightLine);
    }

    /// <summary>
    /// Gets the start point.
    /// </summary>
    /// <param name="isOnExtension">If the sight line targets a station that is outside the horizontal</param>
    /// <param name="distAlong">The distance along start</param>
    /// <param name="designSurface">The design surface.</param>
    /// <param name="eyeHeight">The eye height.</param>
    /// <param name="eyeOffset">The eye offset.</param>
    /// <param name="direction">The direction.</param>
    /// <returns></returns>
    internal DPoint3d GetStartPoint(ref bool isOnExtension, double distAlong, SurfaceElement designSurface,
      DistanceEntry eyeHeight,
      SignedDistanceEntry eyeOffset,
      VisibilityDirection direction)
    {
      return CalculatePosition(ref isOnExtension, distAlong, this.ReferenceHorizontal,
        this.EyePositionReferenceHorizontal, 
        designSurface, eyeHeight, eyeOffset, direction);
    }
    /// <summary>
    /// Gets the object point.
    /// </summary>
    /// <param name="isOnExtension">If the sight line targets a station that is outside the horizontal</param>
    /// <param name="objDistAlong">The distance along end</param>
    /// <param name="designSurface">The design surface.</param>
    /// <param name="objectHeight">Height of the object.</param>
    /// <param name="objectOffset">The object offset.</param>
    /// <param name="direction">The direction.</param>
    /// <returns></returns>
    internal DPoint3d GetObjectPoint(ref bool isOnExtension, double objDistAlong, SurfaceElement designSurface, 
      DistanceEntry objectHeight,
      SignedDistanceEntry objectOffset,
      VisibilityDirection direction)
    {
      return CalculatePosition(ref isOnExtension, objDistAlong, this.ReferenceHorizontal,
        this.ObjectPositionReferenceHorizontal,
        designSurface, objectHeight, objectOffset, direction);
    }
    /// <summary>
    /// Returns intersectionFound == true and the intersecting position endPoint if the surface intersects the line.
    /// </summary>
    /// <param name="endPoint">The end point of the line.</param>
    /// <param name="intersectionFound"></param>
    /// <param name="intersectionSurfaceType"></param>
    /// <param name="designSurface"></param>
    /// <param name="existingSurface"></param>
    /// <param name="startPoint"></param>
    /// <param name="geomModel"></param>
    public static void FindIntersectionEndPoint(ref DPoint3d endPoint, ref bool intersectionFound, ref SightLineIntersectionType intersectionSurfaceType,
      SurfaceElement designSurface, SurfaceElement existingSurface,
      DPoint3d startPoint,
      GeometricModel geomModel)
    {
      // endPoint is both input (the object point) and output. It is only overwritten when a hit is
      // found, and intersectionFound is only ever set true here, so callers must pass it in false.
      double distanceToLine = startPoint.DistanceXY(endPoint);
      if (null != designSurface || null != existingSurface)
      {
        // Eye and object at the same plan position give no line to test, so no intersection is
        // reported.
        if (distanceToLine > ComparisonHelpers.DISTANCE_TOLERANCE)
        {
          // create temp 3d line to intersect
          DPoint3d[] points = new DPoint3d[2];
          points[0] = startPoint;
          points[1] = endPoint;
          LinearEntity3d lineString = geomModel.ThreeDSpace.GetLinearEntity3dFactory().CreateLinearEntity3d(
            new LineString3d(points),
            false,
            false);
          if (lineString != null)
          {
            ProfiledElement profGeom = lineString.BaseGeometry?.GetAsProfiledElement();
            // With two distinct surfaces, the design surface wins unless the existing surface is
            // hit closer to the eye at a point lying outside the design surface footprint (drape
            // code External).
            if (null != designSurface && null != existingSurface && designSurface != existingSurface)
            {
              // This is the problematic case where the surface can be unhealthy and have non-planar triangle faces 
              // that need to be checked for outside the triangle intersections to the actual surface they intersect
              // this algo needs to intersect the all faces of the surface for intersections, do an additional 3d distance
              // check to be sure that points that match are on the actual surface the origin is passing through, find closest

              // start with checking the design surface  and the quick winner if it is
              LinearPointCollection designPoints = profGeom == null ? null : designSurface.IntersectWith3dLine(profGeom, ComparisonHelpers.DISTANCE_TOLERANCE);
              // The first returned intersection is taken as the one nearest the start point; the
              // line runs from the eye to the object.
              if (null != designPoints && designPoints.Count > 0)
              {
                // design is the closest at the start point
                DPoint3d designEndPoint = designPoints[0].Coordinates;
                double designDistance = startPoint.DistanceXY(designEndPoint);

                // see if there is an intersection with the exisiting surface that is closer
                LinearPointCollection existingPoints = profGeom == null ? null : existingSurface.IntersectWith3dLine(profGeom, ComparisonHelpers.DISTANCE_TOLERANCE);
                if (null != existingPoints && existingPoints.Count > 0)
                {
                  foreach (LinearPoint existPoint in existingPoints)
                  {
                    // Only the first qualifying existing hit is taken; later points are skipped
                    // once intersectionFound is set.
                    if (!intersectionFound)
                    {
                      DPoint3d existingEndPoint = existPoint.Coordinates;
                      double existDistance = startPoint.DistanceXY(existingEndPoint);
                      // check for closer and outside the design surface.
                      if (existDistance < designDistance &&
                          designSurface.DrapePointLinear(existingEndPoint).Code == DTMDrapedPointCode.External)
                      {
                        endPoint = existingEndPoint;
                        intersectionFound = true;
                        intersectionSurfaceType = SightLineIntersectionType.Existing;
                      }
                    }
                  }
                  // fall back to the design surface
                  if (!intersectionFound)
                  {
                    endPoint = designEndPoint;
                    intersectionFound = true;
                    intersectionSurfaceType = SightLineIntersectionType.Design;
                    return;
                  }
                }
                else
                {
                  endPoint = designEndPoint;
                  intersectionFound = true;
                  intersectionSurfaceType = SightLineIntersectionType.Design;
                  return;
                }
              }
              else
              {
                // check the existing surface for an intersection that is outside the design surface bounds.
                LinearPointCollection existingPoints = profGeom == null ? null : existingSurface.IntersectWith3dLine(profGeom, ComparisonHelpers.DISTANCE_TOLERANCE);
                if (null != existingPoints && existingPoints.Count > 0)
                {
                  // Without any design hit, an existing hit counts only if it lies outside the
                  // design surface. Existing terrain under the design surface is treated as
                  // replaced by it.
                  if (designSurface.DrapePointLinear(existingPoints[0].Coordinates).Code == DTMDrapedPointCode.External)
                  {
                    endPoint = existingPoints[0].Coordinates;
                    intersectionFound = true;
                    intersectionSurfaceType = SightLineIntersectionType.Existing;
                    return;
                  }
                }
              }
            }
            else if (null != designSurface)
            {
              // design is the closest at the start point
              LinearPointCollection designPoints = profGeom == null ? null : designSurface.IntersectWith3dLine(profGeom, ComparisonHelpers.DISTANCE_TOLERANCE);
              if (null != designPoints && designPoints.Count > 0)
              {
                endPoint = designPoints[0].Coordinates;
                intersectionFound = true;
                intersectionSurfaceType = SightLineIntersectionType.Design;
                return;
              }
            }
            else if (null != existingSurface)
            {
              LinearPointCollection existingPoints = profGeom == null ? null : existingSurface.IntersectWith3dLine(profGeom, ComparisonHelpers.DISTANCE_TOLERANCE);
              if (null != existingPoints && existingPoints.Count > 0)
              {
                endPoint = existingPoints[0].Coordinates;
                intersectionFound = true;
                intersectionSurfaceType = SightLineIntersectionType.Existing;
                return;
              }
            }
          }
        }
      }
    }
    #endregion

    #region EQUATIONS_BASE_ON_EQ_VARIABLES
    /// <summary>
    /// Rounds up to the multiple passed "AASHTO (June 2004: 1% uphill grades) The computed sight distances is rounded up to the next 1.5m multiple  Chapter 3 page 112"
    /// </summary>
    /// <param name="roundingMultiple">The multiple to round to</param>
    /// <param name="value">The value to round</param>
    /// <returns></returns>
    internal double RoundUpToMultiple(int roundingMultiple, double value)
    {
      // Integer cast of the ceiling, so the result is always a whole multiple. Example: 101.2 with
      // multiple 5 gives ceil(20.24) = 21, so 105. The multiple is an int, so fractional multiples
      // cannot be expressed here.
      return ((int)Math.Ceiling(value / roundingMultiple)) * roundingMultiple;
    }

    /// <summary>
    /// The grade guidelines determine the longitudinal friction factor.
    /// </summary>
    /// <param name="Lf"></param>
    /// <param name="designSpeed"></param>
    /// <param name="roadCategory"></param>
    internal void CalculateLongitudinalFrictionCoeff(ref double Lf, double designSpeed, RoadCategory roadCategory)
    {
      if (roadCategory == RoadCategory.ExtraUrban)
      {
        Lf = 0.0;
        //Extraurban sub-systems
        //| Vd | Lf |
        //| 120 | 0.34 | 
        //| 100 | 0.36 |
        //| 80 | 0.40 |
        //| 70 | 0.44 |
        //| 60 | 0.47 |
        //| 40 | 0.60 |
        //| 0 | 0.50 |
        double f60to140 = 0.6;
        double f40to60 = 0.5000;
        double f60to70 = 0.4693;
        double f70to80 = 0.4400;
        double f80to100 = 0.4000;
        double f100to120 = 0.3600;
        double f120to140 = 0.3400;
        // Each band interpolates between the tabulated friction values. Example: 65 km/h gives 0.5
        // + 5 × (0.4693 − 0.5) / 10 = 0.48465.
        if (designSpeed < 29.0 && designSpeed >= 0.0)
        {
          Lf = f40to60 - (60.0 - designSpeed) * (f40to60 - f60to140) / (31.0);
          return;
        }
        if (designSpeed < 60.0 && designSpeed >= 29.0)
        {
          Lf = f60to140 + (designSpeed - 29.0) * (f40to60 - f60to140) / (31.0);
          return;
        }
        if (designSpeed < 70.0 && designSpeed >= 60.0)
        {
          Lf = f40to60 + (designSpeed - 60.0) * (f60to70 - f40to60) / (10.0);
          return;
        }
        if (designSpeed < 80.0 && designSpeed >= 70.0)
        {
          Lf = f60to70 + (designSpeed - 70.0) * (f70to80 - f60to70) / (10.0);
          return;
        }
        if (designSpeed < 100.0 && designSpeed >= 80.0)
        {
          Lf = f70to80 + (designSpeed - 80.0) * (f80to100 - f70to80) / (20.0);
          return;
        }
        if (designSpeed < 120.0 && designSpeed >= 100.0)
        {
          Lf = f80to100 + (designSpeed - 100.0) * (f100to120 - f80to100) / (20.0);
          return;
        }
        // This band is the only one that does not return, and it includes 140 itself. Above 140
        // the factor is zero.
        if (designSpeed <= 140.0 && designSpeed >= 120.0)
        {
          Lf = f100to120 + (designSpeed - 120.0) * (f120to140 - f100to120) / (20.0);
        }
        else if (designSpeed > 140.0)
        {
          Lf = 0.0;
          return;
        }
      }
      else
      {
        //Urban Sub-systems		Vd | Lf
        //30		0.46		0				0.41		
        //40		0.43		40			0.41		
        //60		0.35		30			0.43		
        //80		0.30		20			0.46
        //100		0.25 		
        //120		0.21
        //0.45
        double f0to60 = 0.4500;
        double f40to80 = 0.4300;
        double f60to100 = 0.3500;
        double f80to120 = 0.3000;
        double f100to140 = 0.2500;
        double f120 = 0.2100;
        // Urban bands mirror the extra-urban ones. Example: 50 km/h gives 0.35 + (−10) × (0.35 −
        // 0.43) / 20 = 0.39.
        if (designSpeed < 25.0 && designSpeed >= 0.0)
        {
          Lf = f40to80 - (40.0 - designSpeed) * (f40to80 - f0to60) / (15.0);
          return;
        }
        if (designSpeed < 40.0 && designSpeed >= 25.0)
        {
          Lf = f40to80 + (designSpeed - 40.0) * (f40to80 - f0to60) / (15.0);
          return;
        }
        if (designSpeed < 60.0 && designSpeed >= 40.0)
        {
          Lf = f60to100 + (designSpeed - 60.0) * (f60to100 - f40to80) / (20.0);
          return;
        }
        if (designSpeed < 80.0 && designSpeed >= 60.0)
        {
          Lf = f80to120 + (designSpeed - 80.0) * (f80to120 - f60to100) / (20.0);
          return;
        }
        if (designSpeed < 100.0 && designSpeed >= 80.0)
        {
          Lf = f100to140 + (designSpeed - 100.0) * (f100to140 - f80to120) / (20.0);
          return;
        }
        if (designSpeed < 120.0 && designSpeed >= 100.0)
        {
          Lf = f120 + (designSpeed - 120.0) * (f120 - f100to140) / (20.0);
          return;
        }
        // At exactly 120, or for a negative speed, no branch assigns Lf, so the caller's value is
        // kept.
        if (designSpeed > 120.0)
        {
          Lf = 0.0;
        }
      }
    }
    /// <summary>
    /// Italian equation to test sight distance
    /// </summary>
    /// <param name="equationVariables"></param>
    /// <param name="sightDistanceType"></param>
    /// <param name="instantGrade">for verticalelementtype==pass/presorpass this isn't used</param>
    /// <returns>The sight distance</returns>
    /// <param name="designSpeed"></param>
    internal double ItalianSightDistanceEquation(StandardVariablesOptions equationVariables,
      SightDistanceType sightDistanceType,
      double designSpeed,
      double instantGrade)
    {
      double calculatedSightDistance = 0.0;

      // Defaults from the ITCP manual
      double Ro = 1.150000;// (kg/m3) Density of air
      double Cx = 0.350000;// Coefficient of resistant force
      double S = 2.100000;// (m2) Projection of a vehicle, perpendicular to the direction of movement
      double M = 1250.000;// (kg) Mass of the vehicle
      double Res = 0.000000;// Coefficient of rolling resistance (tangential effort required to move the vehicle on a flat track)
      double t = 0.000000;// (seconds)
      double dv = 0.100000;//meters to road categories
      double g = 9.81;//gravity constant m/s2
      RoadCategory cat = RoadCategory.ExtraUrban;
      int roundingMultiple = 0;
      if (null != equationVariables)
      {
        g = equationVariables.GravityConstant;
        roundingMultiple = equationVariables.RoundingMultiple;
        Ro = equationVariables.Ro;
        Cx = equationVariables.Cx;
        S = equationVariables.S;
        M = equationVariables.M;
        Res = equationVariables.Res;
        t = equationVariables.t;
        dv = equationVariables.V_interval;
        cat = equationVariables.RoadCategory;
      }
      // 25.92 is 2 × 3.6², converting the aerodynamic term to speed in km/h. Adding Res gives the
      // total resistance per unit v².
      double resCoeff = ((Ro * Cx * S) / (M * 25.92)) + Res;

      double sumSightDistance = 0.0;
      double v = 0;
      double vNext = dv;
      double sightChunk = 0.0;
      double fl = 0.0;
      // Numerically integrates v / (g(fl + i) + r·v²) over speed from 0 to the design speed in
      // steps of dv. A smaller V_interval is more accurate but runs more iterations, and dv must
      // be positive for the loop to end.
      while (v - designSpeed < ComparisonHelpers.DISTANCE_TOLERANCE)
      {
        double sightBySpeedChunk = resCoeff * Math.Pow(v, 2);
        CalculateLongitudinalFrictionCoeff(ref fl, v, cat);
        sightChunk = Math.Abs(v / (g * (fl + instantGrade) + sightBySpeedChunk) * (vNext - v));
        sumSightDistance += sightChunk;
        v += dv;
        vNext += dv;
      }
      // The reaction part is V/3.6 × (2.8 − 0.01V + t); for V = 100 and t = 0 that is 27.78 × 1.8
      // = 50 m. The summed braking term is then divided by 3.6².
      calculatedSightDistance = (designSpeed / 3.6) * (2.8 - (0.01 * designSpeed) + t) + ((1.0 / Math.Pow(3.6, 2))) * sumSightDistance;

      if (roundingMultiple > 0)
      {
        return RoundUpToMultiple(roundingMultiple, calculatedSightDistance);
      }
      return calculatedSightDistance;
    }
    /// <summary>
    /// AASHTO "Green Book" 2011 equation to test sight distance
    /// </summary>
    /// <param name="equationVariables"></param>
    /// <param name="sightDistanceType"></param>
    /// <param name="designSpeed"></param>
    /// <param name="instantGrade">for verticalelementtype==pass/presorpass this isn't used</param>
    /// <returns></returns>
    internal double AASHTOSightDistanceEquation(StandardVariablesOptions equationVariables,
      SightDistanceType sightDistanceType,
      double designSpeed,
      double instantGrade)
    {
      double calculatedSightDistance = 0.0;
      // assume design speed to be the speed limit based reaction distance = 1.47 Vd t = 1.47 Vd (2.5) in English
      // with Vd in mi/h and t set to 2.5 s.. This constant in the consantMultiplierTable needs to be zeroed if the
      // units are metric and 2.5 replaced with .278 if the reaction time needs to be refactored.
      double constantMultiplierK = 1.47; // = 0.278 with reaction time unchanged
      double constantMultiplierC = 1.075; // 0.039
      double constantMultiplierD = 11.2;  // 3.4
      double pnn = 30.0;      // 254.0
      double gravity = 32.2; //9.81;
      double reactionTime = 2.5;
      double gradeThreshold = 0.0;
      int roundingMultiple = 0;

      // Metric and imperial constants are chosen first, but equation variables, when given,
      // override gravity only. The K, C, D and pnn factors always follow the unit system.
      if (m_isMetric)
      {
        constantMultiplierK = 0.278;
        constantMultiplierC = 0.039;
        constantMultiplierD = 3.4;
        pnn = 254.0;
        gravity = 9.81;
      }
      else
      {
        constantMultiplierK = 1.47;
        constantMultiplierC = 1.075;
        constantMultiplierD = 11.2;
        pnn = 30.0;
        gravity = 32.2;
      }
      if (null != equationVariables)
      {
        gravity = equationVariables.GravityConstant;
        roundingMultiple = equationVariables.RoundingMultiple;
        reactionTime = equationVariables.ReactionTime;
        gradeThreshold = equationVariables.GradeThreshold;
      }
      double reactionTimeDistance = constantMultiplierK * designSpeed * reactionTime;

      // Grades smaller in size than the threshold use the level formula. Example in metric, V =
      // 100, t = 2.5: 69.5 + 0.039 × 10000 / 3.4 = 184.2.
      if (gradeThreshold - Math.Abs(instantGrade) > ComparisonHelpers.SLOPE_TOLERANCE)
      {
        double distanceToStop = (constantMultiplierC * Math.Pow(designSpeed, 2) / constantMultiplierD);
        calculatedSightDistance = reactionTimeDistance + distanceToStop;
      }
      else // on grade!
      {
        // a = beta1 x beta2 vd1.47 in metric... 0.039 vd2 in metric		
        //Braking Distance on Grade
        //where a = deceleration rate, feet/s2
        //G = Gravity acceleration constant, 32.2 feet/s2
        //G = gradient, percent/100, + for upgrades, - for down grades
        double distanceToStop = Math.Pow(designSpeed, 2) / (pnn * (constantMultiplierD / gravity + instantGrade));
        calculatedSightDistance = reactionTimeDistance + distanceToStop;
      }

      if (roundingMultiple > 0)
      {
        // The result is in meters; dividing by master units per meter returns it in model units.
        return RoundUpToMultiple(roundingMultiple, calculatedSightDistance) / m_masterPerMeter;
      }
      return calculatedSightDistance / m_masterPerMeter;
    }

    /// <summary>
    /// Australian equation to test sight distance, averaging the grade over the braking distance
    /// </summary>
    /// <param name="equationVariables"></param>
    /// <param name="relaxedSightDistance"></param>
    /// <param name="sightDistanceType"></param>
    /// <param name="direction"></param>
    /// <param name="distAlong"></param>
    /// <param name="designSpeed"></param>
    /// <param name="grade"></param>
    /// <returns></returns>
    internal double AustralianSightDistanceEquation(StandardVariablesOptions equationVariables,
      ref double relaxedSightDistance,
      SightDistanceType sightDistanceType,
      VisibilityDirection direction,
      double distAlong,
      ref double designSpeed,
      ref double grade)
    {
      double calculatedSightDistance = 0.0;
      relaxedSightDistance = 0.0;
      // AU assume design speed limit == design speed & reaction distance = 1000*Vd/3600 * t = 0.2777 Vd t in M and t set to 2.5 s.. 
      // This constant in the consantMultiplierTable needs to be set as 2.5) 
      //in Eng: Reaction Distance = 1.47 Vd t = 1.47 Vd 2.5  (wet surface) 
      // in Eng: Reaction Distance (best) = 1.47 Vd 1  (dry surface) 
      // with v in mi/h and t 1.0 

      double constantMultiplierK = 0.2777777;
      double pnn = 254.0;
      double reactionTime = 2.5;
      double coefficientOfDeceleration = 0.36;

      double maxCoefficientOfDeceleration = 0.0;
      int roundingMultiple = 0;
      if (m_isMetric)
      {
        constantMultiplierK = 0.2777777777777778;
        pnn = 254.0;
      }
      else
      {
        constantMultiplierK = 1.47;
        pnn = 30.0;
      }
      if (null != equationVariables)
      {
        roundingMultiple = equationVariables.RoundingMultiple;
        reactionTime = equationVariables.ReactionTime;
        coefficientOfDeceleration = equationVariables.CoefficientOfDeceleration;
        maxCoefficientOfDeceleration = equationVariables.MaxCoefficientOfDeceleration;
      }
      double reactionTimeDistance = constantMultiplierK * designSpeed * reactionTime;
      int averageRange = 1;
      // Reaction distance is rounded to whole units before use. Example: 0.27778 × 100 × 2.5 =
      // 69.44, which becomes 69.
      reactionTimeDistance = Math.Round(reactionTimeDistance, 0); 

      double grafDist = 0.0;// Graf curve length on a single vertical element
      // With the curve length fixed at 0, this is the level braking length, rounded up to whole
      // units. It sets how far ahead the grade is averaged, starting past the reaction distance.
      double vgrafDist = designSpeed * designSpeed / (pnn * (coefficientOfDeceleration + (0.01 * grafDist)));
      vgrafDist = RoundUpToMultiple(averageRange, vgrafDist);
      double averageGrade = FindAverageGradeOverDistance(distAlong, direction, vgrafDist, reactionTimeDistance, averageRange);
      // The averaged grade is written back through the ref parameter so the sight line records the
      // grade actually used.
      grade = averageGrade;
      // Example: V = 100, d = 0.36, level average grade: 10000 / (254 × 0.36) = 109.4, plus 69
      // gives 178.4.
      double gradeChunk = designSpeed * designSpeed / (pnn * (coefficientOfDeceleration + averageGrade));
      calculatedSightDistance = reactionTimeDistance + gradeChunk;
      // A relaxed distance is produced only when a positive maximum deceleration is supplied;
      // otherwise it stays 0, which later grading reads as no relaxed limit.
      if (maxCoefficientOfDeceleration > 0.0)
      {
        double relaxedGradeChunk = designSpeed * designSpeed / (pnn * (maxCoefficientOfDeceleration + averageGrade));
        relaxedSightDistance = reactionTimeDistance + relaxedGradeChunk;
      }
      if (roundingMultiple > 0)
      {
        if (maxCoefficientOfDeceleration > 0.0)
        {
          relaxedSightDistance = RoundUpToMultiple(roundingMultiple, relaxedSightDistance) / m_masterPerMeter;
        }
        return RoundUpToMultiple(roundingMultiple, calculatedSightDistance) / m_masterPerMeter;
      }
      else if (maxCoefficientOfDeceleration > 0.0)
      {
        relaxedSightDistance = relaxedSightDistance / m_masterPerMeter;
      }
      return calculatedSightDistance / m_masterPerMeter;
    }

    /// <summary>
    /// French equation to test sight distance
    /// </summary>
    /// <param name="equationVariables"></param>
    /// <param name="sightDistanceType"></param>
    /// <param name="designSpeed"></param>
    /// <param name="instantGrade">for verticalelementtype==pass/presorpass this isn't used</param>
    /// <param name="distAlong"></param>
    /// <returns></returns>
    internal double FrenchSightDistanceEquationARP(StandardVariablesOptions equationVariables,
      SightDistanceType sightDistanceType,
      double designSpeed,
      double instantGrade,
      double distAlong)
    {
      double calculatedSightDistance = 0.0;
      double speedConversion = 0.2777777777777778; // km/h to m/s
      double reactionTime = 2.0;
      double gravity = 9.81;
      int roundingMultiple = 0;
      RoadCategory roadCat = RoadCategory.Lanes2x2;
      if (null != equationVariables)
      {
        gravity = equationVariables.GravityConstant;
        roundingMultiple = equationVariables.RoundingMultiple;
        reactionTime = equationVariables.ReactionTime;
        roadCat = equationVariables.RoadCategory;
      }
      double dangerousZoneLength = 0;
      // Only the three lane categories have a danger zone length; any other category returns 0.
      // The caller then skips that eye position in the forward run.
      if (roadCat == RoadCategory.Lanes2)
      {
        dangerousZoneLength = 92;
      }
      else if (roadCat == RoadCategory.Lanes3lanes2)
      {
        dangerousZoneLength = 102;
      }
      else if (roadCat == RoadCategory.Lanes2x2)
      {
        dangerousZoneLength = 120;
      }
      else {
        return calculatedSightDistance;
      }

      double forN = FindCurveRadius(distAlong);
      double priorityRoadCurveSpeed = 0.0;
      // The limiting curve speed is L / (1 + 346 / R^1.5). Example: R = 400 and L = 92 give 92 /
      // 1.043 ≈ 88.2. The radius is 0 on straights, so the check is skipped there.
      if (forN > 0.01)
      {
        // for Route Principale	For Virage Horizontal
        priorityRoadCurveSpeed = dangerousZoneLength / (1.0 + (346.0 / Math.Pow(forN, 1.5)));
      }

      double verticalElementLength = FindVerticalElementLength(distAlong);
      double priorityRoadLongSpeed = 0.0;
      // The grade-limited speed applies only on vertical elements longer than 250. It uses the
      // grade in percent, squared.
      if (verticalElementLength > 250.0)
      {
        // for Route Principale	For Elements verticaux
        priorityRoadLongSpeed = dangerousZoneLength - 0.31 * Math.Pow(instantGrade * 100.0, 2);
      }

      // Overall check for the max speed
      double speed = designSpeed;
      if (forN > 0.01 && speed - priorityRoadCurveSpeed > ComparisonHelpers.DISTANCE_TOLERANCE)
      {
        speed = priorityRoadCurveSpeed;
      }
      if (priorityRoadLongSpeed > 0 && speed - priorityRoadLongSpeed > ComparisonHelpers.DISTANCE_TOLERANCE)
      {
        speed = priorityRoadLongSpeed;
      }

      // Reusing the km/h-to-m/s factor makes gravF = 2g / 0.2778² ≈ 254.3. Braking then reduces to
      // V² / (254.3(f + G)), for example 8100 / (254.3 × 0.40) ≈ 79.6 at 90 km/h.
      double coefficientOfDeceleration = speedConversion;
      double gravF = 2.0 * gravity / (coefficientOfDeceleration * coefficientOfDeceleration);
      double navigationFrictionCoeff = FindCoeffForSpeed(this.FrenchBrakingCoefficients, speed);
      double distReactionTime = speedConversion * speed * reactionTime;
      double calcFactor1 = 1.0;
      // The 1.25 factor on braking distance applies only to a curve of radius below 120.
      if (forN > 0.01 && forN < 120.0)
      {
        calcFactor1 = 1.25;
      }
      // the speed factor only applies below a radius of 120.0
      double distStoppping = speed * speed / (gravF * (navigationFrictionCoeff + instantGrade));
      calculatedSightDistance = distReactionTime + calcFactor1 * distStoppping;
      // Check for minimum distance required (the car always travels the minimum during stopping)
      double minSightDistance = 3.5 * speed * coefficientOfDeceleration;
      if (calculatedSightDistance < minSightDistance)
      {
        calculatedSightDistance = minSightDistance;
      }
      if (roundingMultiple > 0)
      {
        return RoundUpToMultiple(roundingMultiple, calculatedSightDistance) / m_masterPerMeter;
      }
      return calculatedSightDistance / m_masterPerMeter;
    }

    #endregion

    #region ROAD_AND_VERTICAL_INFO_HELPERS
    internal List<SpeedSection> SpeedSections
    {
      get
      {
        if (null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.SpeedTable)
        {
          return new List<SpeedSection>(this.ReferenceHorizontal.SpeedTable.SpeedSections);
        }
        return new List<SpeedSection>();
      }
    }
    internal double MetersPerSecondToSpeedPerHour(double speedInMetersPerSecond)
    {
      double speedPerHour = 0.0;
      if(m_isMetric)
      {
        speedPerHour = speedInMetersPerSecond * 3.6;
      }
      else
      {
        // Imperial path: model units per second × 3600 / 5280 gives miles per hour. Example: 1 m/s
        // with 3.2808 ft/m gives about 2.237 mph.
        speedPerHour = (speedInMetersPerSecond * m_masterPerMeter * 3600.0) / 5280.0;
      }
      return speedPerHour;
    }
    internal double SpeedPerHourToMetersPerSecond(double speedPerHour)
    {
      double speedInMetersPerSecond = 0.0;
      if (m_isMetric)
      {
        speedInMetersPerSecond = speedPerHour / 3.6;
      }
      else
      {
        speedInMetersPerSecond = speedPerHour / ((m_masterPerMeter * 3600.0) / 5280.0);
      }
      return speedInMetersPerSecond;
    }
    internal double FindDesignSpeed(double distanceAlong, int designSpeedIndex)
    {
      double designSpeedMPS = 0.0;
      List<SpeedSection> speedSections = this.SpeedSections;
      if (speedSections.Count > 0 && null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.SpeedTable)
      {
        // The station is used as a distance along the table. The index argument is fixed at 0 and
        // designSpeedIndex is not passed on.
        designSpeedMPS = SpeedTable.DesignSpeedAtStation(speedSections, distanceAlong, 0);
      }
      return MetersPerSecondToSpeedPerHour(designSpeedMPS);
    }
    internal double FindMaxDesignSpeedForRange(double distanceAlong, double reactionDistance, int designSpeedIndex)
    {
      double designSpeedMPS = 0.0;
      if (SpeedSections.Count > 0 && null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.SpeedTable)
      {
        designSpeedMPS = this.ReferenceHorizontal.SpeedTable.MaxSpeedForRange(distanceAlong,
          distanceAlong + reactionDistance, 0);
      }
      return MetersPerSecondToSpeedPerHour(designSpeedMPS);
    }
    internal double FindInstantaneousGrade(double distanceAlong, VisibilityDirection direction)
    {
      double instantaneousGrade = 0.0;
      if (null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.ActiveProfileBaseGeometry)
      {
        instantaneousGrade = this.ReferenceHorizontal.ActiveProfileEntity.BaseProfileGeometry.GetSlopeAtX(distanceAlong);
        if (direction == VisibilityDirection.Reverse)
        {
          instantaneousGrade *= -1.0;
        }
      }
      return instantaneousGrade;
    }

    internal double FindAverageGradeOverDistance(double distanceAlong, VisibilityDirection direction,
      double distanceToAverage,
      double reactionDistance,
      int roundingMultiple)
    {
      double averageOverDistance = 0.0;
      double instantaneousGrade = 0.0;
      double sumOverDistance = 0.0;
      double distance = 0.0;
      int range = 0;
      // The sampling step is the rounding multiple and must be positive for either loop to end.
      int incrementValue = roundingMultiple;
      if (null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.ActiveProfileBaseGeometry)
      {
        if (direction == VisibilityDirection.Reverse)
        {
          distance = distanceAlong - reactionDistance;
          range = 0;
          // Samples start past the reaction distance and cover distanceToAverage beyond it. Both
          // ends are included, so at least one sample is taken when distanceToAverage >= 0.
          // Reverse slopes are negated so uphill stays positive.
          while (distance >= distanceAlong - distanceToAverage - reactionDistance)
          {
            instantaneousGrade = this.ReferenceHorizontal.ActiveProfileEntity.BaseProfileGeometry.GetSlopeAtX(distance);
            if (direction == VisibilityDirection.Reverse)
            {
              instantaneousGrade *= -1.0;
            }
            distance -= incrementValue;
            sumOverDistance += instantaneousGrade;
            range++;
          }
        }
        else {
          distance = distanceAlong + reactionDistance;
          range = 0;
          while (distance <= distanceAlong + distanceToAverage + reactionDistance)
          {
            instantaneousGrade = this.ReferenceHorizontal.ActiveProfileEntity.BaseProfileGeometry.GetSlopeAtX(distance);

            distance += incrementValue;
            sumOverDistance += instantaneousGrade;
            range++;
          }
        }
        // Plain mean of equally spaced samples, not weighted by element.
        averageOverDistance = sumOverDistance / range;
      }
      return averageOverDistance;
    }

    internal double FindCurveRadius(double distanceAlong)
    {
      double curveRadius = 0.0;
      if (null != this.ReferenceHorizontal)
      {
        LinearPoint position = this.ReferenceHorizontal.BaseGeometry.GetPointAtDistanceOffset(distanceAlong,
          0.0);

        // Zero or infinite curvature means no finite radius, so 0 is returned; callers treat 0 as
        // a straight.
        if ((double)position.Curvature != 0.0 && !double.IsInfinity((double)position.Curvature))
        {
          curveRadius = Math.Abs((1.0) / (double)position.Curvature);
        }
      }
      return curveRadius;
    }
    internal double FindVerticalElementLength(double distanceAlong)
    {
      double verticalElementLength = 0.0;
      if (null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.ActiveProfileBaseGeometry)
      {
        LinearPoint point = this.ReferenceHorizontal.ActiveProfileEntity.BaseProfileGeometry.GetPointAtX(distanceAlong);
        if (null != point)
        {
          LinearElement element = point?.LinearElement;
          if (null != element)
          {
            // In a complex profile, the sub-element under the point gives the length; otherwise
            // the whole element is used.
            LinearElement[] complex = (element as ProfileComplex)?.GetSubProfileElements();
            if (element is ProfileComplex && null != complex)
            {
              if (point.SubComponentIndex < complex.Length)
              {
                element = complex[point.SubComponentIndex];
              }
            }
            verticalElementLength = element.Length;
          }
        }
      }

      return verticalElementLength;
    }

    internal double ComputeSightDistance(ref double designSpeed,
      ref double relaxedSightDistance,
      double distAlong,
      double instantaneousGrade,
      ref double averageGrade,
      SightDistanceMethod sightDistanceMethod,
      SightDistanceType sightDistanceType,
      VisibilityDirection direction,
      StandardVariablesOptions equationVariables)
    {
      double calculatedSightDistance = 0.0;
      // The relaxed distance is reset here and only the Australian method sets it again; the
      // others leave it at 0.
      relaxedSightDistance = 0.0;
      switch (sightDistanceMethod)
      {
        case SightDistanceMethod.Italian_SSD:
          {
            calculatedSightDistance = this.ItalianSightDistanceEquation(equationVariables,
              sightDistanceType,
              designSpeed,
              instantaneousGrade);
          }
          break;
        case SightDistanceMethod.AASHTO_2011_SSD:
          {
            calculatedSightDistance = this.AASHTOSightDistanceEquation(equationVariables,
              sightDistanceType,
              designSpeed,
              instantaneousGrade);
          }
          break;
        case SightDistanceMethod.Australian_SSD:
          {
            calculatedSightDistance = this.AustralianSightDistanceEquation(equationVariables,
              ref relaxedSightDistance,
              sightDistanceType,
              direction,
              distAlong,
              ref designSpeed,
              ref averageGrade);
          }
          break;
        case SightDistanceMethod.French_ARP_SSD:
          {
            calculatedSightDistance = this.FrenchSightDistanceEquationARP(equationVariables,
              sightDistanceType,
              designSpeed,
              instantaneousGrade,
              distAlong);
          }
          break;
      }
      return calculatedSightDistance;
    }
    #endregion

    #region SIGHT_LINE_HELPERS
    internal SightVisibilityLine CreateSightLine(ref double distAchieved,
      ref SightVisibilityLine failedTestLine,
      DPoint3d startPoint,
      DPoint3d endPoint,
      DPoint3d objectPoint,
      double designSpeed,
      double instantGrade,
      double averageGrade,
      double requiredSightDistance,
      double relaxedSightDistance,
      bool displayFailureLines,
      bool intersectionFound,
      SightLineIntersectionType intersectionSurfaceType,
      bool moveTargetBackToAchieveVis,
      VisibilityDirection direction)
    {
      // Determine Type of Line
      LinearPoint eyePositionOfRef = this.ReferenceHorizontal.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular(startPoint);
      // The eye, the end point and the object are all projected onto the extended centerline, so
      // achieved distance is measured along the road, not along the line itself.
      LinearPoint endPosition = this.ReferenceHorizontal.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular(endPoint);
      LinearPoint objectPosition = this.ReferenceHorizontal.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular(objectPoint);
      
      // Distance achieved is signed by direction so that it is positive when the end lies ahead of
      // the eye.
      if(direction == VisibilityDirection.Forward)
      {
        distAchieved = endPosition.DistanceAlong - eyePositionOfRef.DistanceAlong; 
      }
      else
      {
        distAchieved = eyePositionOfRef.DistanceAlong - endPosition.DistanceAlong;
      }

      double lineLengthXY = startPoint.DistanceXY(endPoint);

      // Every line starts as Unacceptable; SetSightLineType upgrades it.
      SightVisibilityLine sightLine = new SightVisibilityLine(SightLineType.Unacceptable,
        intersectionSurfaceType,
        eyePositionOfRef.DistanceAlong,
        endPosition.DistanceAlong,
        objectPosition.DistanceAlong,
        designSpeed,
        instantGrade,
        averageGrade,
        requiredSightDistance,
        relaxedSightDistance,
        distAchieved,
        lineLengthXY,
        startPoint, endPoint, objectPoint);

      if (intersectionFound)
      {
        if (displayFailureLines)
        {
          if (moveTargetBackToAchieveVis)
          {
            // displayFailureLines is false in the only caller shown, so the blocked test line is
            // not built there.
            failedTestLine = new SightVisibilityLine(SightLineType.TestLine, intersectionSurfaceType,
              eyePositionOfRef.DistanceAlong,
              endPosition.DistanceAlong,
              objectPosition.DistanceAlong,
              designSpeed,
              instantGrade,
              averageGrade,
              requiredSightDistance,
              relaxedSightDistance,
              distAchieved,
              lineLengthXY,
              startPoint, endPoint, objectPoint);
          }
        }
      }
      return sightLine;
    }
    internal void SetSightLineType(ref SightVisibilityLine sightLine,
      ref SightVisibilityLine movedTargetSightLine,
      ref double movedTargetSightDistance,
      ref bool effectiveDistanceFound,
      bool intersectionFound,
      double requiredSightDistance,
      double distAchieved,
      double sightDistanceRelaxed)
    {
      // if no intersection was found and the required distance is not greater then the
      // sight line must be desired type
      if (!intersectionFound && (requiredSightDistance - distAchieved) < ComparisonHelpers.DISTANCE_TOLERANCE)
      {
        sightLine.SightVisLineType = SightLineType.Desired;
        // Since we don't need to consider any other combinations, since the sightline can't be shorter 
        // than the desired and no intersection was found
        effectiveDistanceFound = true;
      }
      else if (intersectionFound)
      {
        // A blocked line is graded through the last clear line that was kept as the moved target.
        // It is Relaxed when that clear distance reaches the relaxed distance.
        if (null != movedTargetSightLine && sightDistanceRelaxed > 0.0 && 
          (sightDistanceRelaxed - movedTargetSightDistance) < ComparisonHelpers.DISTANCE_TOLERANCE)
        {
          // evaluate moved target line if not null first
          movedTargetSightLine.SightVisLineType = SightLineType.Relaxed;
        }
        // regular sight line check
        else if (sightDistanceRelaxed > 0.0 && (sightDistanceRelaxed - distAchieved) < ComparisonHelpers.DISTANCE_TOLERANCE)
        {
          if (Math.Abs(requiredSightDistance - sightDistanceRelaxed) < ComparisonHelpers.DISTANCE_TOLERANCE)
          {
            sightLine.SightVisLineType = SightLineType.Desired;
          }
          else {
            sightLine.SightVisLineType = SightLineType.Relaxed;
          }
        }
        if (null != movedTargetSightLine)
        {
          movedTargetSightLine.SightVisIntersectionType = sightLine.SightVisIntersectionType;
        }
      }
      else
      {
        movedTargetSightDistance = distAchieved;
        movedTargetSightLine = sightLine;
      }
    }
    internal void AddSightLinesForEyeInterval(SightVisibilityLine sightLine, SightVisibilityLine movedTargetSightLine,
      SightVisibilityLine failedTestLine,
      bool effectiveDistanceFound, bool intersectionFound)
    {
      // A line is added for its grade only when it reached the required distance unobstructed.
      // Blocked cases below add the moved target and test line, or the blocked line itself.
      if (effectiveDistanceFound)
      {
        AddSightLineToList(sightLine);
      }
      // additional lines not determined by sight lines type but show how the final sight lines were achieved
      if (intersectionFound)
      {
        if (null != movedTargetSightLine)
        {
          AddSightLineToList(movedTargetSightLine);
          if (null != failedTestLine)
          {
            AddSightLineToList(failedTestLine);
          }
        }
        else if (null != sightLine)
        {
          // this forces that the actual calulated line shows if move target is turned off or
          // the sightLine is unachievable and no move target line exists
          AddSightLineToList(sightLine);
        }
      }
    }

    /// <summary>
    /// This setting came from the civil model.
    /// </summary>
    /// <param name="geomModel"></param>
    /// <param name="masterPerMeter"></param>
    /// <param name="sightDistanceMethodEntry"></param>
    /// <param name="equationVariables"></param>
    /// <param name="distanceDefinition"></param>
    /// <param name="eyeInterval"></param>
    /// <param name="eyeOffset"></param>
    /// <param name="eyeHeight"></param>
    /// <param name="moveTargetBackToAchieveVis"></param>
    /// <param name="designSpeed"></param>
    /// <param name="sightDistanceType"></param>
    /// <param name="objectInterval"></param>
    /// <param name="objectOffset"></param>
    /// <param name="objectHeight"></param>
    /// <param name="sightDistanceRequired"></param>
    /// <param name="sightDistanceRelaxed"></param>
    internal void CreateSightLines(GeometricModel geomModel,
      double masterPerMeter,
      OptionEntry<SightDistanceMethod> sightDistanceMethodEntry,
      StandardVariablesOptions equationVariables,
      DistanceDefinition distanceDefinition,
      double eyeInterval,
      SignedDistanceEntry eyeOffset,
      DistanceEntry eyeHeight,
      bool moveTargetBackToAchieveVis,
      double designSpeed,
      SightDistanceType sightDistanceType,
      double objectInterval,
      SignedDistanceEntry objectOffset,
      DistanceEntry objectHeight,
      double sightDistanceRequired,
      double sightDistanceRelaxed)
    {
      bool displayFailureLines = false;
      m_masterPerMeter = masterPerMeter;
      // Metric is inferred only from an exact scale of 1.0; any other scale selects the imperial
      // constants.
      m_isMetric = (masterPerMeter == 1.0 ? true : false);

      double relaxedSightDistance = 0.0;
      double distAchieved = 0.0;

      double calculatedDesignSpeedMS = designSpeed;
      double instantaneousGrade = 0.0;
      double averageGrade = 0.0;
      // Only the fixed-value method keeps the caller's relaxed distance; the equation methods
      // produce their own.
      if (sightDistanceMethodEntry.Value != SightDistanceMethod.Standard_9_71)
      {
        sightDistanceRelaxed = 0.0;
      }
      if (sightDistanceMethodEntry.Value == SightDistanceMethod.French_ARP_SSD)
      {
        this.PopulateFrenchBrakingCoefficients();
      }
      SurfaceElement designSurface = ReferenceDesignSurface?.SurfaceElement;
      SurfaceElement existingSurface = ReferenceSurface?.SurfaceElement;
      // With no surface there is nothing to drape or intersect, so no lines are created and the
      // list is left as it was.
      if (null == designSurface && null == existingSurface)
      {
        // nothing uses the surfaces, exit early
        return;
      }

      bool existingAndDesignAreSameObject = false;
      if (designSurface == existingSurface)
      {
        // so times don't need to draped multiple times for same surface
        existingAndDesignAreSameObject = true;
      }
      // complicated meshes can generate extra points vs using the ngon for draping and optimized intersecting
      if (null != designSurface)
      {
        MeshElement meshElement = designSurface as MeshElement;
        if (meshElement != null)
        {
          // Design meshes are replaced by their parts visible along +Z, so draping and line
          // intersection see only the upward-facing top surface. Hidden or overhanging faces could
          // otherwise give extra intersection points.
          designSurface = new MeshElement(PolyfaceHeader.VisibleParts(new List<PolyfaceHeader>() { meshElement.Polyface }, DVector3d.UnitZ));
        }
      }
      // When both references are the same object, the existing surface is pointed at the already
      // reduced design mesh. Both then stay the same instance, which later same-surface checks in
      // FindIntersectionEndPoint and CalculatePosition depend on.
      if (existingAndDesignAreSameObject)
      {
        existingSurface = designSurface;
      }
      else if (null != existingSurface)
      {
        MeshElement meshElement = existingSurface as MeshElement;
        if (meshElement != null)
        {
          existingSurface = new MeshElement(PolyfaceHeader.VisibleParts(new List<PolyfaceHeader>() { meshElement.Polyface }, DVector3d.UnitZ));
        }
      }

      VisibilityDirection direction = VisibilityDirection.Forward;
      // A start greater than the end runs the stations backwards; the same direction flag also
      // flips offsets and grades.
      if (distanceDefinition.StartDistance.Value > distanceDefinition.EndDistance.Value)
      {
        direction = VisibilityDirection.Reverse;
      }
      if (direction == VisibilityDirection.Forward)
      {
        // The last eye station is one interval before the end distance.
        for (double eyeDistAlong = distanceDefinition.StartDistance.Value;
          eyeDistAlong - (distanceDefinition.EndDistance.Value - eyeInterval) < ComparisonHelpers.DISTANCE_TOLERANCE;
          eyeDistAlong += eyeInterval)
        {
          SightVisibilityLine sightLine = null;
          double requiredSightDistanceChosen = 0.0;
          SightVisibilityLine movedTargetSightLine = null;
          SightVisibilityLine failedTestLine = null;
          double movedTargetSightDistance = 0.0;

          bool effectiveDistanceFound = false;
          bool intersectionFound = false;
          SightLineIntersectionType intersectionSurfaceType = SightLineIntersectionType.None;
          
          bool isOnExtension = false;
          DPoint3d startPoint = new DPoint3d();
          if (null != designSurface)
          {
            startPoint = this.GetStartPoint(ref isOnExtension, eyeDistAlong, designSurface, eyeHeight, eyeOffset, direction);
          }
          else {
            startPoint = this.GetStartPoint(ref isOnExtension, eyeDistAlong, existingSurface, eyeHeight, eyeOffset, direction);
          }
          // Eyes beyond the position horizontal are skipped silently; eyes with no surface under
          // them are reported and skipped.
          if (isOnExtension)
          {
            // if line is beyond the horizontal skip for finite elements!
            continue;
          }
          if (startPoint.Z.Equals(ELEVATION_NOT_FOUND))
          {
            Stationing stationing = null;
            if (null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.StationingEntity &&
              null != this.ReferenceHorizontal.StationingEntity.Stationing)
            {
              stationing = this.ReferenceHorizontal.StationingEntity.Stationing;
            }
            NotificationManager.OutputMessage(Formatting.FormatForDisplay.Station(eyeDistAlong, stationing) + ": " +
              StringLocalizer.Instance.GetLocalizedString("EyePositionElevationNotFound"));
            continue;
          }

          if (sightDistanceMethodEntry.Value == SightDistanceMethod.Standard_9_71)
          {
            requiredSightDistanceChosen = sightDistanceRequired;
            relaxedSightDistance = sightDistanceRelaxed;
            // leave the value alone no calculations are done
          }
          else
          {
            int designSpeedIndex = 0;
            calculatedDesignSpeedMS = this.FindDesignSpeed(eyeDistAlong, designSpeedIndex);
            instantaneousGrade = this.FindInstantaneousGrade(eyeDistAlong, direction);
            requiredSightDistanceChosen = ComputeSightDistance(ref calculatedDesignSpeedMS,
              ref relaxedSightDistance,
              eyeDistAlong,
              instantaneousGrade,
              ref averageGrade,
              sightDistanceMethodEntry.Value,
              sightDistanceType,
              direction,
              equationVariables);
            // A zero result, such as an unsupported French road category or an empty speed table,
            // skips this eye.
            if (requiredSightDistanceChosen < ComparisonHelpers.DISTANCE_TOLERANCE)
            {
              // something went wrong with the calculation so ignore the result and go again.
              continue;
            }
          }

          // This overwrites the objectInterval parameter, so the change carries into every later
          // eye station.
          if (!moveTargetBackToAchieveVis)
          {
            objectInterval = requiredSightDistanceChosen;
          }
          // Objects are sampled from one interval past the eye out to the required distance. When
          // the target is not moved back, the interval equals the required distance, so only one
          // object is tested, exactly at the required distance.
          for (double objectDistAlong = eyeDistAlong + objectInterval; objectDistAlong - (eyeDistAlong + requiredSightDistanceChosen) < ComparisonHelpers.DISTANCE_TOLERANCE;
            objectDistAlong += objectInterval)
          {
            if (!intersectionFound)
            {
              bool objectIsOnExtension = false;
              DPoint3d endPoint = new DPoint3d();
              DPoint3d objPoint = new DPoint3d();
              if (null != designSurface)
              {
                objPoint = this.GetObjectPoint(ref objectIsOnExtension, objectDistAlong, designSurface,
                  objectHeight, objectOffset, direction);
              }
              else
              {
                objPoint = this.GetObjectPoint(ref objectIsOnExtension, objectDistAlong, existingSurface,
                  objectHeight, objectOffset, direction);
              }

              if (objectIsOnExtension)
              {
                continue;
              }
              if (objPoint.Z.Equals(ELEVATION_NOT_FOUND))
              {
                Stationing stationing = null;
                if (null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.StationingEntity &&
                  null != this.ReferenceHorizontal.StationingEntity.Stationing)
                {
                  stationing = this.ReferenceHorizontal.StationingEntity.Stationing;
                }
                NotificationManager.OutputMessage(Formatting.FormatForDisplay.Station(objectDistAlong, stationing) + ": " +
                  StringLocalizer.Instance.GetLocalizedString("ObjectPositionElevationNotFound"));
                continue;
              }
              endPoint = objPoint;
              FindIntersectionEndPoint(ref endPoint, ref intersectionFound, ref intersectionSurfaceType,
                designSurface, existingSurface, startPoint, geomModel);

              sightLine = CreateSightLine(ref distAchieved,
                ref failedTestLine,
                startPoint, endPoint, objPoint,
                SpeedPerHourToMetersPerSecond(calculatedDesignSpeedMS),
                instantaneousGrade,
                averageGrade,
                requiredSightDistanceChosen,
                relaxedSightDistance,
                displayFailureLines,
                intersectionFound,
                intersectionSurfaceType,
                moveTargetBackToAchieveVis,
                direction);
            }
            // This runs even when the sampling block above was skipped by an earlier intersection.
            // It then re-grades the last line built, and the break below ends the loop.
            SetSightLineType(ref sightLine,
              ref movedTargetSightLine,
              ref movedTargetSightDistance,
              ref effectiveDistanceFound,
              intersectionFound,
              requiredSightDistanceChosen,
              distAchieved,
              relaxedSightDistance);

            // The first clear line at or beyond the required distance, or the first blocked line,
            // ends the search for this eye position.
            if (effectiveDistanceFound || intersectionFound)
            {
              break;
            }
            // If the next step would overshoot the required distance, the object is pulled back so
            // the loop increment lands exactly on it. Example: eye 100, required 184.2, interval
            // 50 gives objects 150, 200, 250, then 284.2 instead of 300.
            if ((objectDistAlong - (eyeDistAlong + requiredSightDistanceChosen)) <
              (-ComparisonHelpers.DISTANCE_TOLERANCE) &&
              (objectDistAlong + objectInterval - (eyeDistAlong + requiredSightDistanceChosen)) >
              ComparisonHelpers.DISTANCE_TOLERANCE)
            {
              objectDistAlong = (eyeDistAlong + requiredSightDistanceChosen) - objectInterval;
            }
          }
          AddSightLinesForEyeInterval(sightLine, movedTargetSightLine, failedTestLine,
            effectiveDistanceFound, intersectionFound);
        }
      }
      else {
        // reverse direction method
        for (double eyeDistAlong = distanceDefinition.StartDistance.Value;
          (distanceDefinition.EndDistance.Value + eyeInterval) - eyeDistAlong < ComparisonHelpers.DISTANCE_TOLERANCE; 
          eyeDistAlong -= eyeInterval)
        {
          SightVisibilityLine sightLine = null;
          double requiredSightDistanceChosen = 0.0;
          SightVisibilityLine movedTargetSightLine = null;
          SightVisibilityLine failedTestLine = null;
          double movedTargetSightDistance = 0.0;

          bool effectiveDistanceFound = false;
          bool intersectionFound = false;
          SightLineIntersectionType intersectionSurfaceType = SightLineIntersectionType.None;

          bool isOnExtension = false;
          DPoint3d startPoint = new DPoint3d();
          if (null != designSurface)
          {
            startPoint = this.GetStartPoint(ref isOnExtension, eyeDistAlong, designSurface, eyeHeight, eyeOffset, direction);
          }
          else {
            startPoint = this.GetStartPoint(ref isOnExtension, eyeDistAlong, existingSurface, eyeHeight, eyeOffset, direction);
          }
          if (isOnExtension)
          {
            // if line is beyond the horizontal skip for finite elements!
            continue;
          }
          if (startPoint.Z.Equals(ELEVATION_NOT_FOUND))
          {
            Stationing stationing = null;
            if (null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.StationingEntity &&
              null != this.ReferenceHorizontal.StationingEntity.Stationing)
            {
              stationing = this.ReferenceHorizontal.StationingEntity.Stationing;
            }
            NotificationManager.OutputMessage(Formatting.FormatForDisplay.Station(eyeDistAlong, stationing) + ": " +
              StringLocalizer.Instance.GetLocalizedString("EyePositionElevationNotFound"));
            continue;
          }
          if (sightDistanceMethodEntry.Value == SightDistanceMethod.Standard_9_71)
          {
            requiredSightDistanceChosen = sightDistanceRequired;
            relaxedSightDistance = sightDistanceRelaxed;
          }
          else
          {
            int designSpeedIndex = 0;
            calculatedDesignSpeedMS = this.FindDesignSpeed(eyeDistAlong, designSpeedIndex);
            // In reverse, a missing speed stops the whole run with an error instead of skipping
            // the eye.
            if (calculatedDesignSpeedMS <= 0)
            {
              NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("SpeedTableNotFound"));
              return;
            }
            instantaneousGrade = this.FindInstantaneousGrade(eyeDistAlong, direction);
            requiredSightDistanceChosen = ComputeSightDistance(ref calculatedDesignSpeedMS,
              ref relaxedSightDistance,
              eyeDistAlong,
              instantaneousGrade,
              ref averageGrade,
              sightDistanceMethodEntry.Value,
              sightDistanceType,
              direction,
              equationVariables);
            if (requiredSightDistanceChosen < ComparisonHelpers.DISTANCE_TOLERANCE)
            {
              // something went wrong with the calculation so ignore the result and go again.
              continue;
            }
          }

          if (!moveTargetBackToAchieveVis)
          {
            objectInterval = requiredSightDistanceChosen;
          }
          // Objects are sampled behind the eye, down to eye minus the required distance.
          for (double objectDistAlong = eyeDistAlong - objectInterval; eyeDistAlong - requiredSightDistanceChosen - objectDistAlong < ComparisonHelpers.DISTANCE_TOLERANCE;
            objectDistAlong -= objectInterval)
          {
            if (!intersectionFound)
            {
              bool objectIsOnExtension = false;
              DPoint3d endPoint = new DPoint3d();
              DPoint3d objPoint = new DPoint3d();
              if (null != designSurface)
              {
                objPoint = this.GetObjectPoint(ref objectIsOnExtension, objectDistAlong, designSurface,
                  objectHeight, objectOffset, direction);
              }
              else {
                objPoint = this.GetObjectPoint(ref objectIsOnExtension, objectDistAlong, existingSurface,
                  objectHeight, objectOffset, direction);
              }
              if (objectIsOnExtension)
              {
                continue;
              }
              if (objPoint.Z.Equals(ELEVATION_NOT_FOUND))
              {
                Stationing stationing = null;
                if (null != this.ReferenceHorizontal && null != this.ReferenceHorizontal.StationingEntity && 
                  null != this.ReferenceHorizontal.StationingEntity.Stationing)
                {
                  stationing = this.ReferenceHorizontal.StationingEntity.Stationing;
                }
                NotificationManager.OutputMessage(Formatting.FormatForDisplay.Station(objectDistAlong, stationing) + ": " +
                  StringLocalizer.Instance.GetLocalizedString("ObjectPositionElevationNotFound"));
                continue;
              }
              endPoint = objPoint;
              FindIntersectionEndPoint(ref endPoint, ref intersectionFound, ref intersectionSurfaceType,
                designSurface, existingSurface, startPoint, geomModel);

              sightLine = CreateSightLine(ref distAchieved,
                ref failedTestLine,
                startPoint, endPoint, objPoint,
                SpeedPerHourToMetersPerSecond(calculatedDesignSpeedMS),
                instantaneousGrade,
                averageGrade,
                requiredSightDistanceChosen,
                relaxedSightDistance,
                displayFailureLines,
                intersectionFound,
                intersectionSurfaceType,
                moveTargetBackToAchieveVis,
                direction);
            }
            SetSightLineType(ref sightLine,
              ref movedTargetSightLine,
              ref movedTargetSightDistance,
              ref effectiveDistanceFound,
              intersectionFound,
              requiredSightDistanceChosen,
              distAchieved,
              relaxedSightDistance);

            if (effectiveDistanceFound || intersectionFound)
            {
              break;
            }
            // Mirror of the forward clamp: when the next step would pass eye minus required
            // distance, the object is set so the decrement lands exactly on that distance.
            if ((eyeDistAlong - requiredSightDistanceChosen - objectDistAlong) <
              (-ComparisonHelpers.DISTANCE_TOLERANCE) &&
              (eyeDistAlong - requiredSightDistanceChosen - (objectDistAlong - objectInterval)) >
              ComparisonHelpers.DISTANCE_TOLERANCE)
            {
              objectDistAlong = (eyeDistAlong - requiredSightDistanceChosen) + objectInterval;
            }
          }
          AddSightLinesForEyeInterval(sightLine, movedTargetSightLine, failedTestLine, 
            effectiveDistanceFound, intersectionFound);
        }
      }
    }
    #endregion

    #region XML_COMPUTE_STRING_UNMARSHALLER
    /// <summary>
    /// Convert an xml fragment to a list of sight lines
    /// </summary>
    internal void PopulateSightLinesFromXmlFrag()
    {
      // An empty fragment leaves the list unchanged. LoadXml throws on malformed text.
      if (!string.IsNullOrEmpty(this.m_xmlFragment))
      {
        XmlDocument xmlDoc = new XmlDocument();
        xmlDoc.LoadXml(this.m_xmlFragment);
        // Lines are found by tag name, so the root element name is not checked.
        XmlNodeList sections = xmlDoc.GetElementsByTagName("SightVisibilityLines");
        if (null != sections)
        {
          foreach (object section in sections)
          {
            XmlNodeList lines = ((XmlNode)section)?.SelectNodes("SightVisibilityLine");
            if (null != lines)
            {
              foreach (XmlNode node in lines)
              {
                SightLineType sightLineType = SightLineType.Unacceptable;
                // These attributes are required; a missing one throws. Only the five derived
                // values below are optional and default to 0.
                string typeValue = node.Attributes["sightLineType"].Value;
                switch (typeValue)
                {
                  case "Desired":
                    {
                      sightLineType = SightLineType.Desired;
                    }
                    break;
                  case "Relaxed":
                    {
                      sightLineType = SightLineType.Relaxed;
                    }
                    break;
                  case "Unacceptable":
                    {
                      sightLineType = SightLineType.Unacceptable;
                    }
                    break;
                  case "TestLine":
                    {
                      sightLineType = SightLineType.TestLine;
                    }
                    break;
                  // An unknown type string loads as Unacceptable, not as an error.
                  default:
                    {
                      sightLineType = SightLineType.Unacceptable;
                    }
                    break;
                }

                SightLineIntersectionType intersectionType = SightLineIntersectionType.None;
                string intersectionTypeValue = node.Attributes["sightLineIntersectionType"].Value;
                switch (intersectionTypeValue)
                {
                  case "None":
                    {
                      intersectionType = SightLineIntersectionType.None;
                    }
                    break;
                  case "Existing":
                    {
                      intersectionType = SightLineIntersectionType.Existing;
                    }
                    break;
                  case "Design":
                    {
                      intersectionType = SightLineIntersectionType.Design;
                    }
                    break;
                  default:
                    {
                      intersectionType = SightLineIntersectionType.None;
                    }
                    break;
                }

                // Numbers are parsed with the invariant culture to match CreateXml, so a fragment
                // reads the same under any locale.
                double eyeDA = Convert.ToDouble(node.Attributes["eyePositionDistanceAlong"].Value, CultureInfo.InvariantCulture);
                double endDA = Convert.ToDouble(node.Attributes["actualEndPositionDistanceAlong"].Value, CultureInfo.InvariantCulture);
                double objDA = Convert.ToDouble(node.Attributes["objectPositionDistanceAlong"].Value, CultureInfo.InvariantCulture);

                double designSpeed = 0.0;
                double instantaneousGrade = 0.0;
                double averageGrade = 0.0;
                double requiredSightDistance = 0.0;
                double relaxedSightDistance = 0.0;
                if (null != node.Attributes["designSpeed"])
                {
                  designSpeed = Convert.ToDouble(node.Attributes["designSpeed"].Value, CultureInfo.InvariantCulture);
                }
                if (null != node.Attributes["instantaneousGrade"])
                {
                  instantaneousGrade = Convert.ToDouble(node.Attributes["instantaneousGrade"].Value, CultureInfo.InvariantCulture);
                }
                if (null != node.Attributes["averageGrade"])
                {
                  averageGrade = Convert.ToDouble(node.Attributes["averageGrade"].Value, CultureInfo.InvariantCulture);
                }
                if (null != node.Attributes["sightDistanceRequired"])
                {
                  requiredSightDistance = Convert.ToDouble(node.Attributes["sightDistanceRequired"].Value, CultureInfo.InvariantCulture);
                }
                if (null != node.Attributes["sightDistanceRelaxed"])
                {
                  relaxedSightDistance = Convert.ToDouble(node.Attributes["sightDistanceRelaxed"].Value, CultureInfo.InvariantCulture);
                }

                double achievedSightDistance = Convert.ToDouble(node.Attributes["sightDistanceAchieved"].Value, CultureInfo.InvariantCulture);

                double eyeX = Convert.ToDouble(node.Attributes["startPointX"].Value, CultureInfo.InvariantCulture);
                double eyeY = Convert.ToDouble(node.Attributes["startPointY"].Value, CultureInfo.InvariantCulture);
                double eyeZ = Convert.ToDouble(node.Attributes["startPointZ"].Value, CultureInfo.InvariantCulture);
                DPoint3d startPoint = new DPoint3d(eyeX, eyeY, eyeZ);
                double endX = Convert.ToDouble(node.Attributes["endPointX"].Value, CultureInfo.InvariantCulture);
                double endY = Convert.ToDouble(node.Attributes["endPointY"].Value, CultureInfo.InvariantCulture);
                double endZ = Convert.ToDouble(node.Attributes["endPointZ"].Value, CultureInfo.InvariantCulture);
                DPoint3d endPoint = new DPoint3d(endX, endY, endZ);
                double objX = Convert.ToDouble(node.Attributes["objectPointX"].Value, CultureInfo.InvariantCulture);
                double objY = Convert.ToDouble(node.Attributes["objectPointY"].Value, CultureInfo.InvariantCulture);
                double objZ = Convert.ToDouble(node.Attributes["objectPointZ"].Value, CultureInfo.InvariantCulture);
                DPoint3d objectPoint = new DPoint3d(objX, objY, objZ);

                // Plan length is recomputed from the points and is not stored.
                double lineLengthXY = startPoint.DistanceXY(endPoint);

                SightVisibilityLine sightLine = new SightVisibilityLine(sightLineType,
                  intersectionType,
                  eyeDA,
                  endDA,
                  objDA,
                  designSpeed,
                  instantaneousGrade,
                  averageGrade,
                  requiredSightDistance,
                  relaxedSightDistance,
                  achievedSightDistance,
                  lineLengthXY, 
                  startPoint, endPoint, objectPoint);
                this.AddSightLineToList(sightLine);
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Create storable XMl from the sight lines
    /// </summary>
    /// <returns></returns>
    internal string CreateXml()
    {
      XmlDocument document = new XmlDocument();
      // The declaration names iso-8859-1, but OuterXml returns a .NET string, so the label only
      // matters to whoever later encodes that text.
      XmlDeclaration dec = document.CreateXmlDeclaration("1.0", "iso-8859-1", "yes");
      document.AppendChild(dec);
      XmlElement root = document.CreateElement("OpenRoads");
      document.AppendChild(root);
      XmlElement sightLines = document.CreateElement("SightVisibilityLines");
      // Going through GetSightLines means an empty list is filled from the existing fragment
      // first, so resaving keeps previously stored lines.
      foreach (SightVisibilityLine line in this.GetSightLines())
      {
        XmlElement sightLine = document.CreateElement("SightVisibilityLine");
        sightLine.SetAttribute("sightLineType", line.SightVisLineType.ToString());
        sightLine.SetAttribute("sightLineIntersectionType", line.SightVisIntersectionType.ToString());
        sightLine.SetAttribute("eyePositionDistanceAlong", line.EyePositionDistanceAlongReferenceHorizontal.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("actualEndPositionDistanceAlong", line.ActualEndPositionDistanceAlongReferenceHorizontal.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("objectPositionDistanceAlong", line.ObjectPositionDistanceAlongReferenceHorizontal.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("designSpeed", line.DesignSpeed.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("instantaneousGrade", line.InstantaneousGrade.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("averageGrade", line.AverageGrade.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("sightDistanceRequired", line.SightDistanceRequired.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("sightDistanceRelaxed", line.SightDistanceRelaxed.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("sightDistanceAchieved", line.SightDistanceAchieved.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("startPointX", line.StartPoint.X.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("startPointY", line.StartPoint.Y.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("startPointZ", line.StartPoint.Z.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("endPointX", line.EndPoint.X.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("endPointY", line.EndPoint.Y.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("endPointZ", line.EndPoint.Z.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("objectPointX", line.ObjectPoint.X.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("objectPointY", line.ObjectPoint.Y.ToString(CultureInfo.InvariantCulture));
        sightLine.SetAttribute("objectPointZ", line.ObjectPoint.Z.ToString(CultureInfo.InvariantCulture));
        sightLines.AppendChild(sightLine);
      }
      root.AppendChild(sightLines);
      return document.OuterXml;
    }
    #endregion

    #endregion
    #region APPLICATION_FEATURE_DEF

    /// <summary>
    /// The domain type, from which the application feature is derived.
    /// </summary>
    public override Type ApplicationFeatureDefinitionType
    {
      get { return typeof(ContentManagement.SightVisibilitySectionObjectSettings); }
    }

    #endregion

    #region NESTED_TYPES
    /// <summary>
    /// Flags selecting which sight line types are displayed
    /// </summary>
    [Flags]
    public enum SightLineDisplayFlags : int
    {
      SV_NONE = 0,
      SV_DESIRED = 1,
      SV_RELAXED = 2,
      SV_UNACCEPTABLE = 4,
      /// <summary>
      /// SV_ALL is the union of the three individual flags and must be updated if one is added.
      /// </summary>
      SV_ALL = 7,
    }

    /// <summary>
    /// The direction along the horizontal in which visibility is tested
    /// </summary>
    public enum VisibilityDirection : int
    {
      Forward = 1,
      Reverse = 2,
    }
    #endregion
  }
}
