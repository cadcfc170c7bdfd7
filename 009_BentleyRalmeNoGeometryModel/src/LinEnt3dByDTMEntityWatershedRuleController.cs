using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;

namespace Bentley.RalmeNo.GeometryModel
{
  /// <summary>
  ///   Class implementing a forward controller for LinEnt3dByDTMEntityWatershedRule class
  /// </summary>
  public class LinEnt3dByDTMEntityWatershedRuleController : GeometricRuleController<LinEnt3dByDTMEntityWatershedRule>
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

    private EntryHolder<DistanceEntry> m_minimumDepthHolder;

    #endregion

    #region Constructors

    /// <summary>
    /// Base constructor
    /// </summary>
    public LinEnt3dByDTMEntityWatershedRuleController()
    {
      this.InitializeNullEntries();
    }

    /// <summary>
    /// Create the controller for an existing rule
    /// </summary>
    /// <param name="objectSpace"></param>
    /// <param name="rule"></param>
    public LinEnt3dByDTMEntityWatershedRuleController(IObjectTracker objectSpace, LinEnt3dByDTMEntityWatershedRule rule)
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
    #endregion

    #region Overrides

    /// <summary>
    ///   Update the rule, reseting it if need be
    /// </summary>
    public override void UpdateRule()
    {
      if (this.CurrentRule != null)
        return;

        // The point is handed over as a shallow copy, so later edits to the point holder do not
        // move the new rule's point.
        this.CurrentRule = new LinEnt3dByDTMEntityWatershedRule(CivilModel, m_dtmElement, (PointEntry) m_point.Entry.ShallowCopy(), m_minimumDepthHolder.Entry, m_factory);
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
    /// Gets the minimum depth.
    /// </summary>
    public EntryHolder<DistanceEntry> MinimumDepth
    {
      get
      {
        return m_minimumDepthHolder;
      }
    }

    #endregion

    #region Private functions

    internal void InitializeNullEntries()
    {
      // Only creates the holders when missing, so entries loaded by SetEntries survive.
      if (m_point == null)
      {
        PointEntryHolder.CreateIfUndefined(ref m_point, this);
      }

      if (m_minimumDepthHolder == null)
      {
          m_minimumDepthHolder = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
      }
    }

    internal void NullEntries()
    {
      m_point = null;
      m_minimumDepthHolder = null;
    }

    internal void SetEntries()
    {
      m_point = PointEntryHolder.CreateFromShallowCopy(this.CurrentRule.ReferencePoint, this);
      // A shallow copy is wrapped so editing the holder leaves the rule's own minimum depth
      // untouched.
      m_minimumDepthHolder = new EntryHolder<DistanceEntry>((DistanceEntry)(this.CurrentRule.MinimumDepth.ShallowCopy()));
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
      // The minimum depth is always marked passive after the entries are refreshed from a rule.
      if (m_minimumDepthHolder != null)
        m_minimumDepthHolder.IsPassive = true;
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
