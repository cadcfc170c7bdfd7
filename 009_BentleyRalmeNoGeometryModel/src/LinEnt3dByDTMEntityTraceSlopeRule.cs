using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
  /// <summary>
  /// Rule implementation of an element to be traced from a trace point by either
  /// slope, distance or minimum depth.
  /// </summary>
  public class LinEnt3dByDTMEntityTraceSlopeRule : BaseLinEnt3dRule
  {
    #region TargetTags
    /// <summary>
    /// Tags used to reference different model elements to fix persistence
    /// </summary>
    public enum ReferenceTags
    {
      DTMElement = 1,
    }
    #endregion TargetTags

    #region EntryTags
    /// <summary>
    /// Tags used to reference different entries to fix persistence
    /// </summary>
    public enum EntryTags
    {
      StartPoint = 1,
      NearPoint = 2,
      /// <summary>
      /// These values follow on from 2, so Distance is 3, Slope 4 and MinimumDepth 5; renumbering
      /// breaks stored rules.
      /// </summary>
      Distance,
      Slope,
      MinimumDepth,
    }
    #endregion EntryTags

    #region TraceSlopeDirection
    public enum TraceSlopeDirection
    {
      Up = 1,
      Down = 2,
    }
    #endregion

    #region TraceSlopeDirection
    private OptionEntry<LinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection> m_TraceSlopeDirection =
      new OptionEntry<TraceSlopeDirection>(TraceSlopeDirection.Up);
    #endregion

    private bool m_slopeLocked = true;

    private List<LinearElement> m_alternativeSolutions = new List<LinearElement>();    // Role is to store the possible solutions as an array

    #region Constructors

    /// <summary>
    /// Empty constructor
    /// </summary>
    protected LinEnt3dByDTMEntityTraceSlopeRule()
    {
    }

    /// <summary>
    /// Create an empty rule
    /// </summary>
    internal static LinEnt3dByDTMEntityTraceSlopeRule Create()
    {
      return new LinEnt3dByDTMEntityTraceSlopeRule();
    }

    /// <summary>
    /// Create the complete rule to trace a linear element from the given trace point
    /// by slope, distance or minimum depth.
    /// </summary>
    public LinEnt3dByDTMEntityTraceSlopeRule(CivilModel civilModel,
                                             DTMEntity dtmEntity,
                                             PointEntry startPoint,
                                             PointEntry nearPoint,
                                             SlopeEntry slope,
                                             DistanceEntry distance,
                                             DistanceEntry minPondDepth,
                                             OptionEntry<TraceSlopeDirection> TraceSlopeDirection,
                                             bool slopeLocked,
                                             ILinearEntity3dFactory factory)
      : base(civilModel)
    {
      // The DTM entity is mandatory and the start point is always added; the other entries are
      // optional and simply omitted when null.
      this.AddMandatoryReferenceEntity((uint)ReferenceTags.DTMElement, dtmEntity);

      this.AddEntry((uint)EntryTags.StartPoint, startPoint);
      if (nearPoint != null) this.AddEntry((uint)EntryTags.NearPoint, nearPoint);
      if (slope != null) this.AddEntry((uint)EntryTags.Slope, slope);
      if (distance != null) this.AddEntry((uint)EntryTags.Distance, distance);
      if (minPondDepth != null) this.AddEntry((uint)EntryTags.MinimumDepth, minPondDepth);
      this.m_TraceSlopeDirection = TraceSlopeDirection;
      this.m_slopeLocked = slopeLocked;

      // The geometry is built at once, so every entry and option has to be set before this call.
      this.CreateGeometry(factory, true);
    }

    #endregion //Constructors

    /// <summary>
    /// The slope value.
    /// </summary>
    public SlopeEntry Slope
    {
      get { return GetEntry((uint)EntryTags.Slope) as SlopeEntry; }
    }

    /// <summary>
    /// The distance value.
    /// </summary>
    public DistanceEntry Distance
    {
      get { return GetEntry((uint)EntryTags.Distance) as DistanceEntry; }
    }

    public PointEntry StartPoint
    {
      get { return GetEntry((uint)EntryTags.StartPoint) as PointEntry; }
    }

    public PointEntry NearPoint
    {
      get { return GetEntry((uint)EntryTags.NearPoint) as PointEntry; }
    }

    public DTMEntity ReferenceDTMEntity { get { return GetReferenceEntity<DTMEntity>((uint)(ReferenceTags.DTMElement)); } }

    /// <summary>
    /// Access to the Direction entry value wrapper
    /// </summary>
    public OptionEntry<LinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection> TraceSlopeDirectionValue
    {
      get
      {
        return this.m_TraceSlopeDirection;
      }
      set
      {
        this.m_TraceSlopeDirection = value;
      }
    }

    /// <summary>
    /// Gets or sets the slope locked value.
    /// </summary>
    public bool SlopeLocked
    {
      get
      {
        return m_slopeLocked;
      }
      set
      {
        m_slopeLocked = value;
      }
    }


    /// <summary>
    /// The minimum depth
    /// </summary>
    public DistanceEntry MinimumDepth
    {
      get { return GetEntry((uint)EntryTags.MinimumDepth) as DistanceEntry; }
    }

    /// <summary>
    /// Construct the on-going target linear geometry element
    /// </summary>
    protected override LinearElement ConstructTarget()
    {
      DTM terrainModel = ReferenceDTMEntity.DTM;
      if (terrainModel == null)
        return null;

      DPoint3d startPoint = StartPoint.Value;

      // The start point is draped onto the terrain; a point outside the model or over a void
      // yields no target.
      DTMDrapedPoint drapedStartPoint = terrainModel.DrapePoint(startPoint);

      if (drapedStartPoint.Code == DTMDrapedPointCode.Outside ||
          drapedStartPoint.Code == DTMDrapedPointCode.OverVoidArea)
      {
        return null;
      }

      startPoint = drapedStartPoint.Coordinates;

      double length = 0;
      double slope = 0;
      double minimumDepth = 0.0;

      // Alternatives from a previous construction are discarded so they never mix with this run's
      // results.
      m_alternativeSolutions.Clear();

      // A missing or zero slope leaves the slope at 0.
      if (Slope != null && Slope.Value != 0)
      {
        // The entry is a percentage, for example 5 becomes 0.05; the sign comes only from the
        // direction option, so -5 with Up gives +0.05.
        slope = Slope.Value / 100; // the slope entry is a percentage
        if (TraceSlopeDirectionValue.Value == TraceSlopeDirection.Up)
          slope = Math.Abs(slope);
        else
          slope = -1 * Math.Abs(slope);
      }

      if (Distance != null)
      {
        length = Distance.Value;
      }

      if (MinimumDepth != null)
      {
        minimumDepth = MinimumDepth.Value;
      }

      List<LineString3d> linesTrace = new List<LineString3d>();

      DynamicFeaturesBrowsingDelegate callback = new DynamicFeaturesBrowsingDelegate(FeaturesBrowsingDelegate);

      try
      {
        // With the slope locked the path follows the given slope and length; otherwise it follows
        // the steepest ascent or descent, and slope and distance are ignored.
        if (m_slopeLocked)
        {
          terrainModel.TracePath(startPoint, slope, length, new PathTracingCriteria(), callback, linesTrace);
        }
        else
        {
           TraceUserArgHelper helper = new TraceUserArgHelper();
           if (TraceSlopeDirectionValue.Value == TraceSlopeDirection.Up)
           {
              terrainModel.TraceMaximumAscent(minimumDepth/*minimum height*/, startPoint, TraceUserArgHelper.BrowseTrace, helper);
           }
           else
           {
              terrainModel.TraceMaximumDescent(minimumDepth/*minimum depth*/, startPoint, TraceUserArgHelper.BrowseTrace, helper);
           }

           // A usable trace needs at least two points; fewer gives no target.
           if (helper.points != null && helper.points.Count > 1)
              return new LineString3d(helper.points.ToArray());
           return null;
        }
      }
      catch
      {
        // Any failure while tracing yields no target instead of an exception.
        return null;
      }

      // Now, find the possible solutions and store them as alternative solutions

      double currentDistanceDifference = double.MaxValue;
      LineString3d closestLineString = null;

      // Every candidate traced edge is scored by how close its perpendicular projection of the
      // near point lies to the near point; the closest wins.
      foreach (LineString3d linestring in linesTrace)
      {
        // Without a near point the first candidate is taken as the closest.
        if (NearPoint == null)
        {
          if (closestLineString == null)
            closestLineString = linestring;
          m_alternativeSolutions.Add(linestring);
          continue;
        }

        // Mostly, the NearPoint will be in the perpendicular of the selected course
        var lPoint = linestring.ProjectPointOnPerpendicular(NearPoint.Value, 0.5);

        // With a near point, the candidate whose projection lies closest to it is kept.
        if (lPoint.Coordinates.Distance(NearPoint.Value) < currentDistanceDifference)
        {
          currentDistanceDifference = lPoint.Coordinates.Distance(NearPoint.Value);
          closestLineString = linestring;
        }

        // Store the possible solutions
        m_alternativeSolutions.Add(linestring);
      }

      // Remove the closest line string from the list of alternative solutions
      if (closestLineString != null)
        m_alternativeSolutions.Remove(closestLineString);

      // Returns null when the trace found no candidates; the rest stay available through
      // GetAlternativeSolutions.
      return closestLineString;
    }

    /// <summary>
    /// Callback method
    /// </summary>
    /// <param name="featureInfo"></param>
    /// <param name="oArg"></param>
    /// <returns></returns>
    public bool FeaturesBrowsingDelegate(DTMDynamicFeatureInfo featureInfo, Object oArg)
    {
      var linesTrace = oArg as List<LineString3d>;

      // Only triangle edge features are collected as candidates; the callback returns true to keep
      // browsing.
      if (featureInfo.FeatureType == DTMDynamicFeatureType.TriangleEdge)
      {
        var lineString3d = new LineString3d(featureInfo.FeaturePoints);
        linesTrace.Add(lineString3d);
      }
      return true;
    }

    /// <summary>
    /// This function returns the possible solutions to the path.
    /// </summary>
    public List<LinearElement> GetAlternativeSolutions()
    {
      // The live list is returned, so it changes on the next construction.
      return m_alternativeSolutions;
    }

    /// <summary>
    /// This function updates the distance.
    /// </summary>
    public void SetDistance(DistanceEntry entry)
    {
      if (entry != null)
      {
        AddEntry((uint)EntryTags.Distance, entry);
      }
      else
      {
        // With a null entry the distance is removed only when one is stored.
        if (Distance != null)
          RemoveEntry((uint)EntryTags.Distance, entry);
      }
    }

    protected override void CheckIntegrity(ModelIntegrityReport report)
    {
      base.CheckIntegrity(report);

      if (ReferenceDTMEntity == null)
        report.AddLog(true, this, " : Missing ReferenceDTMEntity.");

      if (StartPoint == null)
        report.AddLog(true, this, " : Missing StartPoint.");

      // Reported only when none of the four optional entries is present; any one of them is
      // enough.
      if (NearPoint == null
        && Slope == null
        && Distance == null
        && MinimumDepth == null)
        report.AddLog(true, this, " : Missing Entry.");
    }
  }
}
