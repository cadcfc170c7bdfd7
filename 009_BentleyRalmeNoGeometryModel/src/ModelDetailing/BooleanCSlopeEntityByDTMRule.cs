using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
	/// <summary>
	/// Boolean CSlopeEntitys and DTM
	/// </summary>
	/// <remarks>
	/// <list type="table">
	/// <item>
	/// <term>References</term>
	/// <description>
	/// <list>
	/// <item>
	/// <term>DTMEntity</term>
	/// <description>DTM Entity.</description>
	/// </item>
  /// <item>
  /// <term>ConicSlopeEntity</term>
  /// <description> Conic Slope Entity.</description>
  /// </item>
  /// </list>
	/// </description>
	/// </item>
	/// <item>
	/// <term>Targets</term>
	/// <description>
	/// <list>
	/// <item>
	/// <term>ConicSlopeEntity</term>
	/// <description>ConicSlope Entity.</description>
	/// </item>
	/// </list>
	/// </description>
	/// </item>
	/// </list>
	/// </remarks>
	public class BooleanCSlopeEntityByDTMRule : BooleanBySurfaceRule
	{

    /// <summary>
    /// Reference Tags in the rule
    /// </summary>
    private enum ReferenceTag
    {
      /// <summary> Reference ConicSlopeEntity</summary> 
      ReferenceCSlopeEnt = 27, 
      /// <summary> Reference Surface</summary>
      ReferenceSurfaceEntity = 30
    }

    /// <summary>
    /// Target Tags in the rule
    /// </summary>
    private enum TargetTags
    {
      /// <summary> Target ConicSlopeEntity. </summary>
      TargetCSlopeEntity = 1,
      /// <summary> Target CSlopesurface. </summary> 
      TargetCSlopesurface = 2 ,
    }
   
		/// <summary>
		///		DTMFeaturedIds
		/// </summary>
		private IList<DTMFeatureId> m_dtmFeaturedIds = new List<DTMFeatureId>();

		#region Constructors

		protected BooleanCSlopeEntityByDTMRule()
		{
			// Forces the boolean to treat the mesh shape as closed. The full constructor sets the
			// same flag.
			m_forceClosedBooleanMeshShape = true;
		}

		/// <summary>
		/// Creates this instance.
		/// </summary>
		/// <returns>new instance</returns>
		internal static BooleanCSlopeEntityByDTMRule Create()
		{
			return new BooleanCSlopeEntityByDTMRule();
		}

		/// <summary>
		/// Building rule for geometric boolean operation by two PolyfaceHeaders.
		/// </summary>
		/// <param name="civilModel">Civil model.</param>
		/// <param name="threeDSpace">Geometric space.</param>
		/// <param name="surfaceEntity">Mesh/Surface Reference Entity.</param>
		/// <param name="cslopeEntity">CSlope Entity.</param>
		/// <param name="objectSpace">Object Space.</param>
		public BooleanCSlopeEntityByDTMRule(CivilModel civilModel, ThreeDSpace threeDSpace, SurfaceEntity surfaceEntity, ConicSlopeEntity cslopeEntity, IObjectTracker objectSpace)
			: base(civilModel, null, objectSpace)
    {
      m_forceClosedBooleanMeshShape = true;
      if (null != cslopeEntity)
      {
        AddDrivenTargetEntity((uint)TargetTags.TargetCSlopeEntity, cslopeEntity);
      }

			if (null != surfaceEntity)
      {
        AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceSurfaceEntity, surfaceEntity);
				var dtmEntity = surfaceEntity as DTMEntity;
				if (dtmEntity != null)
				{
					// A DTM is turned into a mesh surface before it is used as the boolean cutter;
					// other surfaces are used as they are.
					ConstructDTMSurface(threeDSpace, ref dtmEntity);
				}
				else
				{
					AddReferenceBooleanCutterReferenceEntity(surfaceEntity);
				}
      }
      UpdataTarget();
    }
		#endregion

		#region Rule Inputs, Outputs and Expected Entities

		/// <summary>
		///		Gets the collection of DTMFeatureId.
		/// </summary>
		public IList<DTMFeatureId> DTMFeaturedIds
		{
			get { return m_dtmFeaturedIds; }
		}

		/// <summary>
		/// Returns target CSlopesurface entity containing constructed geometry.
		/// </summary>
		public MeshSurfaceEntity TargetCSlopeSurface
		{
			get
			{
				if (null != TargetCSlopeEntity)
					return (TargetCSlopeEntity.MeshSurfEntity);
				return null;
			}
		}

    /// <summary>
    /// Returns target ConicSlope entity containing constructed geometry.
    /// </summary>
    public ConicSlopeEntity TargetCSlopeEntity
    {
      get { return GetTargetEntity<ConicSlopeEntity>((uint)TargetTags.TargetCSlopeEntity); }
    }

    /// <summary>
    /// Returns target surface entity containing constructed geometry.
    /// </summary>
    public SurfaceEntity TargetDTMSurface
    {
      get
      {
        // Reads reference slot 1, which differs from the ReferenceTag values 27 and 30 declared in
        // this class.
        return GetReferenceEntity<SurfaceEntity>(1u);
      }
    }

    /// <summary>
    /// UpdataConicSlope
    /// </summary>
    /// <param name="conicSlopeEntity">conicSlopeEntity</param>
		public void UpdataConicSlope(ConicSlopeEntity conicSlopeEntity)
    {
			if(null!=conicSlopeEntity)
			{
				var meshSurface = conicSlopeEntity.MeshSurfEntity;
				if(null!=meshSurface)
				{
					TargetCSlopeEntity.SetMeshSurfaceEntity(meshSurface);
					UpdataTarget();
				}
			}
    }


    /// <summary>
    /// Works on a clone, so removing features never alters the source terrain. Features listed in
    /// DTMFeaturedIds are removed before the clone is retriangulated.
    /// </summary>
    private void ConstructDTMSurface(ThreeDSpace geometricSpace, ref DTMEntity dtmEntity)
    {
      DTM clone = dtmEntity.DTM.Clone();
      clone.ConvertToDataState();
      foreach(var featureId in m_dtmFeaturedIds)
        clone.DeleteFeatureById(featureId);
      clone.Triangulate();

      MeshElement mesh = new MeshElement (CivilDTM.CreatePolyface(clone));
      // An existing cutter mesh is reused and given the new geometry; otherwise a new
      // internal-construction mesh entity is created.
      if (null != TargetDTMSurface)
        (this.TargetDTMSurface as MeshSurfaceEntity).AssignGeometry(mesh);
      else 
      {
				if (geometricSpace == null)
				{
					geometricSpace = dtmEntity.GeometricSpace as ThreeDSpace;
				}
        var meshSurfaceEntity = geometricSpace.GetMeshSurfaceEntityFactory().CreateMeshSurfaceEntity(mesh);
        meshSurfaceEntity.GeometryClass = GeometryClass.InternalConstruction;
        AddReferenceBooleanCutterReferenceEntity(meshSurfaceEntity);
      }
    }

		#region IBooleanContext Members

		/// <summary>
		/// Boolean Cuttee References.
		/// </summary>
		public override IEnumerable<GeometricEntity> BooleanCutteeReferences
		{
			get
			{
				List<SurfaceEntity> templist = new List<SurfaceEntity>();
				// The cuttee is hidden as internal construction for the boolean, and
				// ConstructTarget later sets the result back to Normal.
				TargetCSlopeSurface.GeometryClass = GeometryClass.InternalConstruction;
                templist.Add(TargetCSlopeSurface);
				return templist;
			}
		}

		/// <summary>
		/// Boolean On Or Off.
		/// </summary>
		public override bool BooleanEnabled
		{
			get { return true; }
		}

		#endregion

		#endregion

		#region Evaluation

		protected override void OnPostEvaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
		{
			if (m_killItself)
			{
				objectSpace.MarkForDeletion(this);
			}
		}

		protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
		{
			//Delete
			foreach (var change in changeEvents)
			{
				// When a relationship on this rule is deleted and there are no cutters left, the
				// rule flags itself, and OnPostEvaluate then deletes it.
				if (change.CLRObject == this && change.IsOnRelationship
					&& change.RelationshipChangeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted
					&& BooleanCutterReferences == null
					)
				{
					m_killItself = true;
					return TargetEvaluationStatus.Accepted;
				}
			}

			if (null != TargetCSlopeEntity)
			{
				bool targetChanged = false;
				List<object> clrObject = new List<object>();
				foreach (ObjectChangeInfo info in changeEvents)
				{
					if (!clrObject.Contains(info.CLRObject))
					{
						clrObject.Add(info.CLRObject);
					}
					if (TargetCSlopeEntity == (info.CLRObject) || TargetCSlopeSurface == (info.CLRObject))
					{
						targetChanged = true;
					}
				}
				// Every path after the deletion check returns Rejected, so this branch changes
				// nothing.
				if (targetChanged)
				{
					return TargetEvaluationStatus.Rejected;
				}
			}
			return TargetEvaluationStatus.Rejected;
		}


		/// <summary>
		/// Construct target.
		/// </summary>
		protected override void ConstructTarget()
		{
			if (TargetCSlopeEntity != null && BooleanTargetReferences != null)
			{
				foreach (var temp in BooleanTargetReferences)
				{
					var surEntity = temp as MeshSurfaceEntity;
					if (null != surEntity)
					{
						// Each mesh result becomes the conic slope's surface; when there are
						// several, the last one wins.
						TargetCSlopeEntity.SetMeshSurfaceEntity(surEntity);
						surEntity.GeometryClass = GeometryClass.Normal;
                    }
				}
			}
		}
		#endregion
  }
}
