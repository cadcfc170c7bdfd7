using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
  /// <summary>
  ///   Class implementing a forward controller for LinEnt3dByDTMEntityPondRule class
  /// </summary>
  public class LinEnt3dByDTMEntityPondRuleController : GeometricRuleController<LinEnt3dByDTMEntityPondRule>
  {
    #region Entries

    private PointEntryHolder m_point;

    #endregion

    #region Target References

    /// <summary>
    /// Store the DTM Element Entity to use in case we are to create a new
    /// rule.
    /// </summary>
    internal DTMEntity m_dtmElement;

    /// <summary>
    /// Store the Reference Trace Path.
    /// </summary>
    private LinearEntity3d m_tracePath;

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

    #region Default entries holders

    private EntryHolder<VolumeEntry> m_volume;
    private EntryHolder<DistanceEntry> m_depth;
    private EntryHolder<DistanceEntry> m_elevation;
    private BoolEntryHolder m_persist = new BoolEntryHolder(new BoolEntry(false));
    private OptionEntryHolder<OptionEntry<LinEnt3dByDTMEntityPondRule.ShowPond>> m_showPond;

    #endregion

    #region Constructors

    /// <summary>
    /// Base constructor
    /// </summary>
    public LinEnt3dByDTMEntityPondRuleController()
    {
      // Fills every holder with its default so the getters never return null before a rule exists.
      this.InitializeNullEntries();
    }

    /// <summary>
    /// Create the rule controller with a selected reference trace path. See also Install method.
    /// </summary>
    /// <param name="referenceTracePath">The reference trace path</param>
    public LinEnt3dByDTMEntityPondRuleController(LinearEntity3d referenceTracePath)
    {
      m_tracePath = referenceTracePath;

      // The trace path is assigned first so the point holder is not created when a path is given.
      this.InitializeNullEntries();
    }

    /// <summary>
    /// Create the controller for an existing rule
    /// </summary>
    /// <param name="objectSpace"></param>
    /// <param name="rule"></param>
    public LinEnt3dByDTMEntityPondRuleController(IObjectTracker objectSpace, LinEnt3dByDTMEntityPondRule rule)
        : base (objectSpace, rule)
    {
      try
      {
        // The existing rule's target entity is dereferenced here, so this constructor expects a
        // rule whose target is already built; any throw still runs the finally block below.
        m_geometricSpace = rule.TargetLinearEntity3d.GeometricSpace as ThreeDSpace;
        this.SetEntries();
      }
      finally
      {
        // Runs whether or not SetEntries threw, so every holder the getters return is non-null
        // afterwards, except the point when a trace path is set.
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
      // Null arguments keep the previously stored factory or space rather than clearing them.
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

    /// <summary>
    /// Set the Descent Trace Reference Path to use in the Create Rule method.
    /// </summary>
    /// <param name="tracePath">The trace's reference path.</param>
    public void SetDescentTraceReference(LinearEntity3d tracePath)
    {
       m_tracePath = tracePath;
    }
    #endregion

    #region Overrides

    /// <summary>
    ///   Update the rule, reseting it if need be
    /// </summary>
    public override void UpdateRule()
    {
      // An existing rule is never rebuilt here; call ResetRule first to have the next update
      // create a new one.
      if (this.CurrentRule != null)
        return;

      // A trace path takes precedence over the point; the point entry is only used when no path is
      // set. Volume, depth, elevation and persist are not passed to the rule here.
      if (m_tracePath != null)
        this.CurrentRule = new LinEnt3dByDTMEntityPondRule(this.CivilModel, m_dtmElement, m_tracePath, m_showPond.Entry, m_factory);
      else
        this.CurrentRule = new LinEnt3dByDTMEntityPondRule(this.CivilModel, m_dtmElement, m_point.Entry, m_showPond.Entry, m_factory);
    }

    /// <summary>
    /// Reset the current rule
    /// </summary>
    public void ResetRule()
    {
      this.CurrentRule = null;
    }

    /// <summary>
    /// The starting point the target element is traced from.
    /// </summary>
    public PointEntryHolder Point
    {
      get
      {
        return m_point;
      }
    }

    /// <summary>
    /// Gets the volume.
    /// </summary>
    public EntryHolder<VolumeEntry> Volume
    {
      get
      {
        return m_volume;
      }
    }

    /// <summary>
    /// Gets the depth.
    /// </summary>
    public EntryHolder<DistanceEntry> Depth
    {
      get
      {
        return m_depth;
      }
    }

    /// <summary>
    /// Gets the elevation.
    /// </summary>
    public EntryHolder<DistanceEntry> Elevation
    {
      get
      {
        return m_elevation;
      }
    }

    /// <summary>
    /// Gets the persist holder.
    /// </summary>
    public BoolEntryHolder Persist
    {
      get
      {
        return m_persist;
      }
    }

    /// <summary>
    /// Gets the show pond value.
    /// </summary>
    public OptionEntryHolder<OptionEntry<LinEnt3dByDTMEntityPondRule.ShowPond>> ShowPond
    {
      get
      {
        return m_showPond;
      }
    }

    #endregion

    #region Private functions

    internal void InitializeNullEntries()
    {
        // The point holder exists only in point mode, so Point returns null while a trace path is
        // in use.
        if (m_tracePath == null)
        {
            PointEntryHolder.CreateIfUndefined(ref m_point, this);
        }

        if (m_volume == null)
        {
            m_volume = new EntryHolder<VolumeEntry>(new VolumeEntry(0.0));
        }

        if (m_depth == null)
        {
            m_depth = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }

        if (m_elevation == null)
        {
            m_elevation = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }

        if (m_showPond == null)
        {
            m_showPond = new OptionEntryHolder<OptionEntry<LinEnt3dByDTMEntityPondRule.ShowPond>>(new OptionEntry<LinEnt3dByDTMEntityPondRule.ShowPond>(LinEnt3dByDTMEntityPondRule.ShowPond.Active));
        }
    }

    internal void NullEntries()
    {
      m_point = null;
    }

    internal void SetEntries()
    {
        // The rule holds either a reference point or a descent trace reference, and the controller
        // mirrors that choice by keeping exactly one of the two.
        if (this.CurrentRule.DescentTraceReference == null)
        {
            m_point = PointEntryHolder.CreateFromShallowCopy(this.CurrentRule.ReferencePoint, this);
            m_tracePath = null;
        }
        else
        {
            m_tracePath = this.CurrentRule.DescentTraceReference;
            m_point = null;
        }

        // Volume, depth and elevation are wrapped in new entries holding the rule's values, so
        // editing them does not alter the rule's own values.
        m_volume = new EntryHolder<VolumeEntry>(new VolumeEntry(this.CurrentRule.Volume));
        m_depth = new EntryHolder<DistanceEntry>(new DistanceEntry(this.CurrentRule.Depth));
        m_elevation = new EntryHolder<DistanceEntry>(new DistanceEntry(this.CurrentRule.Elevation));
        m_showPond = new OptionEntryHolder<OptionEntry<LinEnt3dByDTMEntityPondRule.ShowPond>>(this.CurrentRule.ShowPondValue);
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
        // Only the point is cleared; the other holders are replaced outright by SetEntries.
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
