using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;

namespace Bentley.RalmeNo.GeometryModel
{
  /// <summary>
  ///   Class implementing a forward controller for LinEnt3dByDTMEntityTraceSlopeRule class
  /// </summary>
  public class LinEnt3dByDTMEntityTraceSlopeRuleController : GeometricRuleController<LinEnt3dByDTMEntityTraceSlopeRule>
  {
    #region Entries

    private PointEntryHolder m_startPoint;
    private PointEntryHolder m_nearPoint;
    private EntryHolder<DistanceEntry> m_distance;
    private EntryHolder<SlopeEntry> m_slope;

    #region TargetTags

    /// <summary>
    /// Store the DTM Element Entity to use in case we are to create a new
    /// rule.
    /// </summary>
    internal DTMEntity m_dtmElement;

    #endregion

    #endregion

    #region private variables

    /// <summary>
    /// Store the Geometric Space to use in case we are to create a new
    /// rule.
    /// </summary>
    private ThreeDSpace m_geometricSpace;

    /// <summary>
    /// Store the linear element factory.
    /// </summary>
    internal ILinearEntity3dFactory m_factory;

    #endregion

    #region <entry>_Direction

    private OptionEntryHolder<OptionEntry<LinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection>> m_traceSlopeDirection;

    #endregion

    #region SlopeLocked

    private bool m_slopeLocked = true;

    #endregion

    #region <entry>_MinPondDepth

    private EntryHolder<DistanceEntry> m_minimumDepth;

    #endregion

    #region Constructors

    /// <summary>
    /// Base constructor
    /// </summary>
    public LinEnt3dByDTMEntityTraceSlopeRuleController()
    {
      this.InitializeNullEntries();
    }

    /// <summary>
    /// Create the controller for an existing rule
    /// </summary>
    /// <param name="objectSpace"></param>
    /// <param name="rule"></param>
    public LinEnt3dByDTMEntityTraceSlopeRuleController(IObjectTracker objectSpace, LinEnt3dByDTMEntityTraceSlopeRule rule)
        : base (objectSpace, rule)
    {
      try
      {
        m_geometricSpace = rule.TargetLinearEntity3d.GeometricSpace as ThreeDSpace;
        this.SetEntries();
      }
      finally
      {
        this.InitializeNullEntries();
      }

      this.SetPassiveEntries();
    }
    #endregion

    #region public functions

    /// <summary>
    /// Prepare to work with a given Rule
    /// </summary>
    /// <param name="objectSpace">The object space in which the rule is assumed located</param>
    /// <param name="civilModel">Civil model containing the DTM</param>
    /// <param name="space">Geometric space</param>
    /// <param name="factory"></param>
    public void Install(IObjectTracker objectSpace, Bentley.RalmeNo.Model.CivilModel civilModel,
                        ThreeDSpace space, ILinearEntity3dFactory factory)
    {
      this.InstallInternal(objectSpace, civilModel);
      if (factory != null)
        m_factory = factory;
      if (space != null)
        m_geometricSpace = space;
    }

    /// <summary>
    /// Set the DTM Element to use in the Create Rule method
    /// </summary>
    /// <param name="element"></param>
    public void SetDTMEntity(DTMEntity element)
    {
      m_dtmElement = element;
    }

    #region Set*Point

    /// <summary>
    /// Empty body: calling this, or any of the setters below except SetDirection, has no effect.
    /// </summary>
    public void SetStartPoint()
    {
    }

    public void SetNearPoint()
    {
    }
    #endregion

    public void SetSlope(SlopeEntry slope)
    {
    }

    public void SetDistance(DistanceEntry distance)
    {
    }

    public void SetMinimumDepth(DistanceEntry minMaxElevation)
    {
    }

    public void SetDirection(OptionEntryHandle direction)
    {
      // Changes the option on the existing entry object, so a rule built from that entry sees the
      // new direction too.
      m_traceSlopeDirection.Entry.OptionEntryHandle = direction;
    }

    /// <summary>
    /// Set the space in which the current rule is to be installed.
    /// </summary>
    /// <param name="space"></param>
    public void SetThreeDSpace(ThreeDSpace space)
    {
      m_geometricSpace = space;
    }
    #endregion

    #region Overrides

    /// <summary>
    ///   Update the rule, reseting it if need be
    /// </summary>
    public override void UpdateRule()
    {
      // A new rule takes its inputs from the holders once; later only the distance is pushed to it
      // below.
      if (this.CurrentRule == null)
      {
        this.CurrentRule = new LinEnt3dByDTMEntityTraceSlopeRule(this.CivilModel,
                                                      m_dtmElement,
                                                      this.m_startPoint.Entry,
                                                      this.m_nearPoint.Entry,
                                                      this.m_slope.Entry,
                                                      this.m_distance.Entry,
                                                      this.m_minimumDepth.Entry,
                                                      this.m_traceSlopeDirection.Entry,
                                                      this.SlopeLocked,
                                                      m_factory);
      }

      // A passive distance holder removes the distance from the rule, so the trace is not limited
      // by a length.
      if (!Distance.IsPassive)
        CurrentRule.SetDistance(Distance.Entry);
      else
        CurrentRule.SetDistance(null);
    }

    /// <summary>
    /// The Slope value.
    /// </summary>
    public EntryHolder<SlopeEntry> Slope
    {
      get
      {
        return m_slope;
      }
    }

    /// <summary>
    /// The Distance value.
    /// </summary>
    public EntryHolder<DistanceEntry> Distance
    {
      get
      {
        return m_distance;
      }
    }

    /// <summary>
    /// The Start Point.
    /// </summary>
    public PointEntryHolder StartPoint
    {
      get
      {
        PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
        return m_startPoint;
      }
    }

    /// <summary>
    /// The Near Point.
    /// </summary>
    public PointEntryHolder NearPoint
    {
      get
      {
        PointEntryHolder.CreateIfUndefined(ref m_nearPoint, this);
        return m_nearPoint;
      }
    }

    /// <summary>
    /// Gets the trace slope direction.
    /// </summary>
    public OptionEntryHolder<OptionEntry<LinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection>>
    TraceSlopeDirection
    {
      get
      {
        return m_traceSlopeDirection;
      }
    }

    /// <summary>
    /// Gets or sets the slope locked value.
    /// </summary>
    public bool SlopeLocked
    {
      get
      {
        // Once a rule exists it is the source of truth; the local field only seeds a new rule.
        if (CurrentRule != null)
          return CurrentRule.SlopeLocked;
        return m_slopeLocked;
      }
      set
      {
        m_slopeLocked = value;
        if (CurrentRule != null)
          CurrentRule.SlopeLocked = m_slopeLocked;
      }
    }

    /// <summary>
    /// Gets the minimum depth.
    /// </summary>
    public EntryHolder<DistanceEntry> MinimumDepth
    {
      get
      {
        return m_minimumDepth;
      }
    }

    #endregion

    #region Private functions

    internal void InitializeNullEntries()
    {
      // Distance
      if (m_distance == null)
          m_distance = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));

      // Slope
      if (m_slope == null)
          m_slope = new EntryHolder<SlopeEntry>(new SlopeEntry(0.0));

      // Minimum depth
      if (m_minimumDepth == null)
        m_minimumDepth = new EntryHolder<DistanceEntry>(new DistanceEntry(0.01));

      // Both point holders always exist after this call, unlike the nullable slope, distance and
      // depth entries of the rule.
      PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
      PointEntryHolder.CreateIfUndefined(ref m_nearPoint, this);
      if (m_traceSlopeDirection == null)
      {
        m_traceSlopeDirection =
        new OptionEntryHolder<OptionEntry<LinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection>>(new OptionEntry<LinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection>(LinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection.Up));
      }
    }

    /// <summary>
    /// The point and direction holders are not cleared because SetEntries always replaces the start
    /// point and direction and InitializeNullEntries recreates a missing near point.
    /// </summary>
    internal void NullEntries()
    {
      m_slope = null;
      m_distance = null;
      m_minimumDepth = null;
    }

    internal void SetEntries()
    {
        // Distance
        if (CurrentRule.Distance != null)
          m_distance = new EntryHolder<DistanceEntry>(CurrentRule.Distance);

        // Slope
        if (CurrentRule.Slope != null)
          m_slope = new EntryHolder<SlopeEntry>(CurrentRule.Slope);

        // NearPoint
        if (CurrentRule.NearPoint != null)
          m_nearPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.NearPoint, this);

        // Minimum depth
        if (CurrentRule.MinimumDepth != null)
          m_minimumDepth = new EntryHolder<DistanceEntry>(CurrentRule.MinimumDepth);

        m_startPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.StartPoint, this);
        m_traceSlopeDirection = new OptionEntryHolder<OptionEntry<LinEnt3dByDTMEntityTraceSlopeRule.TraceSlopeDirection>>(CurrentRule.TraceSlopeDirectionValue);
    }

    internal void SetPassiveEntries()
    {
      this.UpdatePassiveEntries();
    }

    /// <summary>
    ///   Retrieves the target linear geometry element
    /// </summary>
    internal LinearEntity3d TargetLinearEntity3d
    {
      get
      {
        if (this.CurrentRule == null)
          return null;

        return this.CurrentRule.TargetLinearEntity3d;
      }
    }

    protected override void UpdateEntries()
    {
      try
      {
        this.NullEntries();
        this.SetEntries();
      }
      finally
      {
        this.InitializeNullEntries();
      }

      this.SetPassiveEntries();
    }

    /// <summary>
    /// Set passive holders
    /// </summary>
    private void UpdatePassiveEntries()
    {
    }

    public override GeometricSpace GeometricSpace
    {
      get
      {
        return m_geometricSpace;
      }
    }
    #endregion
  }
}
