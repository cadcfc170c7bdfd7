/*
 * Holds two related pieces of terrain-model logic. DTMMeshComponent is a geometric component that
 * keeps mesh surface entities and 3D linear entities as embedded elements under two separate tags,
 * and reports the template rule that affects it. DTMPondRule builds a pond terrain model from a 3D
 * linear reference entity: it flattens the entity's points, copies its slope, freeboard, target
 * and method settings into a DTMPondDesignCriteria, asks that object to create the pond, then
 * triangulates the result. Its pre-evaluation step scans change events to decide whether an update
 * should lead to re-evaluation.
 */
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
  public class DTMMeshComponent : GeometricComponent
  {
    private const string className = "Bentley.RalmeNo.GeometryModel.DTMMeshComponent";
    /// <summary>
    /// Each tag keeps one kind of reference apart, so the Add, Get and Clear methods for one kind
    /// never touch the other.
    /// </summary>
    private const string TAG_MeshSurfaceEntity = "Bentley.RalmeNo.GeometryModel.DTMMeshComponent.MeshSurfaceEntity";
    private const string TAG_LinearEntity3d = "Bentley.RalmeNo.GeometryModel.DTMMeshComponent.LinearEntity3d";

    /// <summary>
    /// SetRule writes into this holder, while the Rule property reads the affecting rule from the
    /// base class instead.
    /// </summary>
    private Objects.IObjectHolder m_ruleHolder = new ObjectHolder();

    /// <summary>
    /// Behaves like the protected constructor called with false; Create uses it.
    /// </summary>
    private DTMMeshComponent()
      : base(false)
    {
    }

    protected internal DTMMeshComponent(bool assignNewSyncId)
      : base(assignNewSyncId)
    {
    }

    internal static DTMMeshComponent Create()
    {
      return new DTMMeshComponent();
    }

    internal DTMMeshComponent(GeometricSpace geomSpace)
      : base(geomSpace, true)
    {
    }

    /// <summary>
    /// Searches only the mesh-surface references and compares each one with ==.
    /// </summary>
    private bool EntityExists(GeometricEntity geometricEntity)
    {
      foreach (MeshSurfaceEntity entity in GetMeshSurfaceEntities())
      {
        if (entity == geometricEntity)
          return true;
      }

      return false;
    }

    /// <summary>
    /// Adding an entity that is already listed does nothing, so a mesh surface is stored at most
    /// once.
    /// </summary>
    internal void AddMeshSurface(MeshSurfaceEntity entity)
    {
      if (!EntityExists(entity))
        base.AddEmbeddedElement(entity, TAG_MeshSurfaceEntity);
    }

    internal void ClearAllMeshSurfaces()
    {
      base.RemoveGeometricEntityReferences(TAG_MeshSurfaceEntity);
    }

    /// <summary>
    /// Builds a new list on every call, so changing the returned list does not change the
    /// component; the cast throws InvalidCastException if a reference under this tag points to
    /// another type.
    /// </summary>
    internal IList<MeshSurfaceEntity> GetMeshSurfaceEntities()
    {
      List<MeshSurfaceEntity> meshSurfaceEntities = new List<MeshSurfaceEntity>();

      foreach (GeometricEntityReference entityRef in base.GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
      {
        MeshSurfaceEntity entity = (MeshSurfaceEntity)entityRef.ReferencedGeometricEntity;
        meshSurfaceEntities.Add(entity);
      }
      return meshSurfaceEntities;
    }

    internal void AddLinear3d(LinearEntity3d entity)
    {
      if (!EntityExists(entity))
        base.AddEmbeddedElement(entity, TAG_LinearEntity3d);
    }

    internal void ClearAllLinear3dEntities()
    {
      base.RemoveGeometricEntityReferences(TAG_LinearEntity3d);
    }

    internal IList<LinearEntity3d> GetLinear3dEntities()
    {
      List<LinearEntity3d> linear3dEntities = new List<LinearEntity3d>();

      foreach (GeometricEntityReference entityRef in base.GetGeometricEntityReferences(TAG_LinearEntity3d))
      {
        LinearEntity3d entity = (LinearEntity3d)entityRef.ReferencedGeometricEntity;
        linear3dEntities.Add(entity);
      }
      return linear3dEntities;
    }

    /// <summary>
    /// Collects the objects for a copy in this order: mesh surfaces, then 3D linear entities, then
    /// every embedded element, and finally the rule returned by Rule.
    /// </summary>
    protected override List<object> VirtualGetObjectsToCopy()
    {
      List<object> linked = new List<object>();

      foreach (MeshSurfaceEntity entity in GetMeshSurfaceEntities())
      {
        AddElementToResultList(entity, linked);
      }

      foreach (LinearEntity3d entity in GetLinear3dEntities())
      {
        AddElementToResultList(entity, linked);
      }

      foreach (GeometricEntity element in GetEmbeddedElements())
      {
        AddElementToResultList(element, linked);
      }

      linked.Add(Rule);

      return linked;
    }

    public override Type ApplicationFeatureDefinitionType
    {
      get { return typeof(Bentley.RalmeNo.GeometryModel.ContentManagement.SurfaceTemplateObjectSettings); }
    }

    public DTMMeshByDTMEntityTemplateRule Rule
    {
      get { return base.GetAffectingRule<DTMMeshByDTMEntityTemplateRule>(); }
    }

    internal Objects.IObjectHolder RuleHolder
    {
      get
      {
        return m_ruleHolder;
      }
      set
      {
        m_ruleHolder = value;
      }
    }

    /// <summary>
    /// Stores the rule only in the holder; Rule still reports whatever GetAffectingRule returns.
    /// </summary>
    internal void SetRule(DTMMeshByDTMEntityTemplateRule rule)
    {
      m_ruleHolder.ObjectReference = rule;
    }

  }


  public class DTMPondRule : DTMEntityRule
  {
    private DTMPondDesignCriteria.DTMPondResult m_lastResult;
    /// <summary>
    /// Default option values are Top and Elevation; the public constructor replaces both with the
    /// entries it is given.
    /// </summary>
    private OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum> m_topOrBottom = new OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>(DTMPondDesignCriteria.DTMPondDesignMethodEnum.Top);
    private OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum> m_target = new OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum>(DTMPondDesignCriteria.DTMPondTargetEnum.Elevation);
    /// <summary>
    /// Starts as Explicit and changes only through SetEvaluationMode.
    /// </summary>
    private Objects.RuleManagement.EvaluationMode m_mode = Objects.RuleManagement.EvaluationMode.Explicit;

    protected DTMPondRule()
      : base()
    {
    }

    internal static DTMPondRule Create()
    {
      return new DTMPondRule();
    }

    public DTMPondRule(Bentley.RalmeNo.Model.CivilModel civModel, LinearEntity3d referenceElement,
                                      OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum> perimeterOrInvert, SlopeEntry sideSlope,
                                      DistanceEntry freeBoard, OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum> pondTarget,
                                      VolumeEntry volumeTarget, DistanceEntry elevationTarget, IDTMEntityFactory factory)
      : base(civModel)
    {
      // The reference and all entries are registered before CreateDTM runs, because the getters
      // used later read them back by these tags.
      this.AddMandatoryReferenceEntity((uint)ReferenceTags.ReferenceElement, referenceElement);
      this.m_topOrBottom = perimeterOrInvert;
      this.m_target = pondTarget;

      this.AddEntry((uint)EntryTags.SideSlope, sideSlope);
      this.AddEntry((uint)EntryTags.FreebandHeight, freeBoard);

      this.AddEntry((uint)EntryTags.TargetElevation, elevationTarget);
      this.AddEntry((uint)EntryTags.TargetVolume, volumeTarget);

      this.CreateDTM(factory);
    }

    public void SetEvaluationMode(EvaluationMode newMode)
    { this.m_mode = newMode; }

    public override Objects.RuleManagement.EvaluationMode EvaluationMode
    { get { return this.m_mode; } }

    /// <summary>
    /// Only Updated events are considered, in order, and the first one that matches a case decides
    /// the result. If the reference entity changes, or any DTMPondRule changes, the result is
    /// Accepted; if this rule's own target DTM changes, the result is Rejected. For example, with
    /// [target DTM updated, reference updated] the method returns Rejected at the first event. When
    /// nothing matches, it also returns Rejected.
    /// </summary>
    protected override TargetEvaluationStatus OnPreEvaluation(Objects.IObjectTracker objectSpace, IEnumerable<Objects.ObjectChangeInfo> changeEvents)
    {
      foreach (Objects.ObjectChangeInfo ce in changeEvents)
      {
        if (ce.Action == Bentley.EC.Persistence.ChangeSetElementState.Updated)
        {
          object changedObject = ce.CLRObject;
          LinearEntity3d e = changedObject as LinearEntity3d;
          DTMPondRule rule = changedObject as DTMPondRule;
          DTMEntity dtmEntity = changedObject as DTMEntity;

          if (e != null && e == this.ReferenceEntity)
          {
            return TargetEvaluationStatus.Accepted;
          }

          if (rule != null)
          {
            return TargetEvaluationStatus.Accepted;
          }

          if (dtmEntity != null && dtmEntity == this.TargetDTMEntity)
          {
            return TargetEvaluationStatus.Rejected;
          }
        }
      }

      return TargetEvaluationStatus.Rejected;
    }

    /// <summary>
    /// The result is null when the reference gives no points, when fewer than three points remain
    /// after flattening, or when CreatePond produces no DTM.
    /// </summary>
    protected override Bentley.TerrainModelNET.DTM ConstructTarget()
    {
      Bentley.RalmeNo.LinearGeometry.LinearElement lineElement = this.ReferenceEntity.BaseGeometry;
      bool isOpen = true;
      if (lineElement != null)
      {
        // Only these two closed types count as closed; a null BaseGeometry or any other type is
        // treated as open when points are read.
        if (lineElement is Bentley.RalmeNo.LinearGeometry.ClosedLinearComplex || lineElement is Bentley.RalmeNo.LinearGeometry.ClosedLineString)
        {
          isOpen = false;
        }
      }

      List<Bentley.GeometryNET.DPoint3d[]> points = DTMEntityByElementsRule.GetElementPoints(ReferenceEntity.BaseGeometry, isOpen);
      if (points == null || points.Count == 0)
        return null;

      List<Bentley.GeometryNET.DPoint3d> allPoints = new List<Bentley.GeometryNET.DPoint3d>();
      // Joins all point bundles into one outline; for example, two bundles of 2 and 3 points give
      // 5 reference points.
      foreach (Bentley.GeometryNET.DPoint3d[] bundle in points)
        allPoints.AddRange(bundle);

      Bentley.GeometryNET.DPoint3d[] pondPoints = allPoints.ToArray();

      // Fewer than three points cannot enclose an area, so no pond is attempted.
      if (pondPoints == null || (pondPoints != null && pondPoints.Length < 3))
        return null;

      // Each entry must be present, because reading Value on a missing entry throws
      // NullReferenceException; CheckIntegrity reports such gaps.
      DTMPondDesignCriteria dtmPondDC = new DTMPondDesignCriteria();
      dtmPondDC.SideSlope = this.SideSlope.Value;
      dtmPondDC.FreeBoard = this.FreeBoard.Value;
      dtmPondDC.PondDesignMethod = this.PondDesignMethod.Value;
      dtmPondDC.PondTarget = this.PondTarget.Value;
      dtmPondDC.TargetElevation = TargetElevation.Value;
      dtmPondDC.TargetVolume = TargetVolume.Value;

      dtmPondDC.SetReferencePoints(pondPoints);
      Bentley.TerrainModelNET.DTM createdDTM = null;
      // The result is stored even when no DTM comes back, so LastResult can explain a null target.
      // If a run stops at the point checks above, the result from the previous run is kept.
      m_lastResult = dtmPondDC.CreatePond(out createdDTM);

      if (createdDTM != null)
      {
        // The created model is triangulated before it is returned as the target.
        this.TriangulateDTM(createdDTM);
        return createdDTM;
      }

      return null;
    }

    public DTMPondDesignCriteria.DTMPondResult LastResult
    { get { return this.m_lastResult; } }

    enum ReferenceTags : uint
    { ReferenceElement = 1, }

    /// <summary>
    /// These values are the keys given to AddEntry and GetEntry, so each one must stay unique.
    /// </summary>
    enum EntryTags : uint
    {
      TargetVolume = 1,
      TargetElevation = 2,
      SideSlope = 3,
      /// <summary>
      /// This is the key under which FreeBoard is stored and read.
      /// </summary>
      FreebandHeight = 4,
    }

    public LinearEntity3d ReferenceEntity
    { get { return this.GetReferenceEntity<LinearEntity3d>((uint)ReferenceTags.ReferenceElement); } }

    /// <summary>
    /// Kept in a field rather than the entry table, so GetEntry never returns it; the same holds
    /// for PondTarget.
    /// </summary>
    public OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum> PondDesignMethod
    {
      get { return this.m_topOrBottom; }
      internal set { m_topOrBottom = value; }
    }

    public SlopeEntry SideSlope
    { get { return (SlopeEntry)this.GetEntry((uint)EntryTags.SideSlope); } }

    public DistanceEntry FreeBoard
    { get { return (DistanceEntry)this.GetEntry((uint)EntryTags.FreebandHeight); } }

    public OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum> PondTarget
    {
      get { return this.m_target; }
      internal set { m_target = value; }
    }

    public VolumeEntry TargetVolume
    { get { return (VolumeEntry)this.GetEntry((uint)EntryTags.TargetVolume); } }

    public DistanceEntry TargetElevation
    { get { return (DistanceEntry)this.GetEntry((uint)EntryTags.TargetElevation); } }

    /// <summary>
    /// Adds one log line for each missing reference or entry, after the checks done by the base
    /// class.
    /// </summary>
    protected override void CheckIntegrity(ModelIntegrityReport report)
    {
      base.CheckIntegrity(report);

      if (this.ReferenceEntity == null)
        report.AddLog(true, this, " : Missing ReferenceEntity.");

      if (this.SideSlope == null)
        report.AddLog(true, this, " : Missing SideSlope.");

      if (this.FreeBoard == null)
        report.AddLog(true, this, " : Missing FreebandHeight.");

      if (this.TargetElevation == null)
        report.AddLog(true, this, " : Missing TargetElevation.");

      if (this.TargetVolume == null)
        report.AddLog(true, this, " : Missing TargetVolume.");
    }

  }

}
