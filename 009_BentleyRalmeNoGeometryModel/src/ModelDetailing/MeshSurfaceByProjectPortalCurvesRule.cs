using System.Collections.Generic;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Solids;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
  /// <summary>
  /// A rule is to Mesh by Project Portal Curves.
  /// </summary>
  /// <remarks>
  /// References:
	/// 1 - PortalEntity - The Portal Entity
  /// <para>
  /// </para>
  /// Targets:
  /// <para>
  /// 1 - Project surface
  /// </para>
  /// </remarks>

  public class MeshSurfaceByProjectPortalCurvesRule : BaseGeometricRule
  {
		/// <summary>
		/// The fields are public and are set only by the full constructor. They are not registered
		/// as rule entries, so they stay at their defaults in an instance built with Create.
		/// </summary>
		public bool m_IsForward;
		public double m_ProjectDistance;

    #region Rule Metadata Enumerators

    // References
    internal enum ReferenceTags
    {
      /// <summary> reference PortalEntity </summary>
      ReferencePortalEntity = 1,
    }
	private enum TargetTags
	{
		/// <summary> target projected surface geometry </summary>
		TargetGeometry = 1,
	}
	#endregion

	#region Constructors

	/// <summary>
	/// Constructs an empty rule.
	/// </summary>
	protected MeshSurfaceByProjectPortalCurvesRule()
	{
	}

    /// <summary>
    /// Creates a new empty 'MeshSurfaceByProjectPortalCurvesRule' instance.
    /// </summary>
    /// <returns>The new instance.</returns>
    internal static MeshSurfaceByProjectPortalCurvesRule Create()
    {
      return new MeshSurfaceByProjectPortalCurvesRule();
    }
	/// <summary>
	/// Constructs a new 'MeshSurfaceByProjectPortalCurvesRule' corridor rule.
	/// </summary>
	/// <param name="civilModel">Civil model.</param>
	/// <param name="geomSpace">geomSpace.</param>
	/// <param name="Portal">Portal.</param>
	/// <param name="ProjectDistance">The distance of Project.</param>
	/// <param name="IsForward">true = project forward, false = project backward </param>
	public MeshSurfaceByProjectPortalCurvesRule(CivilModel civilModel, GeometricSpace geomSpace, PortalEntity Portal, double ProjectDistance, bool IsForward)
      : base(civilModel)
	{
    if (null != Portal)
    {
      AddMandatoryReferenceEntity((uint)ReferenceTags.ReferencePortalEntity, Portal);
    }
    m_IsForward = IsForward;
    m_ProjectDistance = ProjectDistance;
		CreateTargetSurface(geomSpace);
	}
	#endregion
	#region Rule Inputs
	/// <summary>
	/// Returns the linear entities of the reference portal.
	/// </summary>
	public IEnumerable<Entity> PortalLinearEntities
	{
		get { return (GetReferenceEntity<PortalEntity>((uint)ReferenceTags.ReferencePortalEntity)).GetLinear3dEntities(); }
	}

	internal LinearEntity ReferenceLine
	{
		// The portal must have been created by a PortalRule, since the projection reads that
		// rule's alignment and station.
		get { return GetReferenceEntity<PortalEntity>((uint)ReferenceTags.ReferencePortalEntity).Rule.ReferenceLine; }
	}

	internal double Station
	{
		get { return GetReferenceEntity<PortalEntity>((uint)ReferenceTags.ReferencePortalEntity).Rule.Station.Value; }
	}

	internal DVector3d ProjectDirection
	{
		get
		{
			// The tangent is taken on the 3D alignment at the portal's station, so a sloping
			// profile tilts the projection.
			LinearPoint endPoint = (this.ReferenceLine as LinearEntity2dInPlan).ActiveLinearEntity3d.BaseGeometry.GetPointAtDistanceOffset(this.Station, 0);
			if (m_IsForward == true)
			{
				
				return endPoint.TangentVector;
			}
			else
			{
				// Projecting backward uses the reversed tangent, with the same distance.
				return DVector3d.Negate(endPoint.TangentVector);
			}
		}
	}


	private void CreateTargetSurface(GeometricSpace geometricSpace)
	{
		MeshElement mesh = CreateSurfaceEntity();
		if (null == mesh)
			return;
		// The first run creates and owns a new mesh entity; later runs replace its geometry so the
		// target identity is kept.
		if (!(this.TargetGeometricEntity is MeshSurfaceEntity))
		{
			MeshSurfaceEntity meshSuface = (geometricSpace as ThreeDSpace).GetMeshSurfaceEntityFactory().CreateMeshSurfaceEntity(mesh);
			SetOwnedTargetEntity(meshSuface);
		}
		else
		{
			(this.TargetGeometricEntity as MeshSurfaceEntity).AssignGeometry(mesh);
		}
		(this.TargetGeometricEntity as MeshSurfaceEntity).GeometryClass = GeometryClass.InternalConstruction;
	}

	private MeshElement CreateSurfaceEntity()
	{
		List<CurveVector> curves = new List<CurveVector>();
		// The cast to LinearEntity3d throws if the portal holds any other kind of linear entity.
		// Entities without base geometry are skipped.
		foreach (LinearEntity3d entity in PortalLinearEntities)
		{
			if (null != entity && null!=entity.BaseGeometry)
			{
				var curveVector = entity.BaseGeometry.GetCurveVector();
				curves.Add(curveVector);
			}
		}
		var plnMesh = PolyfaceHeader.New();
		// Each outline is swept along ProjectDirection by m_ProjectDistance. If this fails, null
		// is returned and the existing target is kept.
		if (MeshBooleanOperator.CreateProjectMesh(out plnMesh, curves, this.ProjectDirection, m_ProjectDistance))
		{
			MeshElement mesh = new MeshElement(plnMesh);
			return mesh;
		}
		else
			return null;
	}


		#endregion
		#region Rule Outputs

    /// <summary>
    /// The output geometric entity.
    /// </summary>
    public override GeometricEntity TargetGeometricEntity
    {
			get { return TargetEntity; }
    }

    #endregion

    /// <summary>
    /// Gets the enum value identifying the 'Target geometry' slot.
    /// </summary>
		protected override uint TargetEntityTag
		{
			get { return (uint)TargetTags.TargetGeometry; }
		}

		#region Guts

		/// <summary>
		/// Evaluate the rule, begin with constructing the target string and construct output/expected element geometry. 
		/// </summary>
		/// <param name="objectSpace">objectSpace.</param>
    protected override void EvaluateTarget(IObjectTracker objectSpace)
    {
      // With no references left, the rule deletes itself but still persists the change.
      if (ReferenceCount == 0)
      {
        objectSpace.MarkForDeletion(this);
      }
      else
      {
        // The object space is passed as the geometric space; CreateTargetSurface casts it to
        // ThreeDSpace only when a new target has to be created.
        CreateTargetSurface(objectSpace as GeometricSpace);
      }
      if (null != objectSpace)
        objectSpace.PersistChanges(this);
    }

    #endregion

    protected override void CheckIntegrity(ModelIntegrityReport report)
    {
    }
  }
}
