using System;
using System.Collections.Generic;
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
	/// ConstructCSlopeDTMCutFillMeshRule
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
	public class GetCSlopeDTMCutFillMeshRule : BaseGeometricRule
	{
		/// <summary>
		/// Reference mesh boolean tags in the rule.
		/// </summary>
		private enum ReferenceTags
		{
			/// <summary> Surface reference entity </summary>
			ReferenceSurfaceEntity = 28, 
			
			/// <summary> Cut Fill Mesh reference entity</summary>
			ReferenceFillMeshCutter = 29,
		}

		/// <summary>
		/// Define target Tags
		/// </summary>
		private enum TargetTags
		{
			/// <summary> Target CSlope entity </summary>
			TargetCSlopeEntity=1,

			/// <summary> Target CSlope surface </summary>
			TargetCSlopesurface = 2,
		}
		
		/// <summary>
		///		DTMFeaturedIds
		/// </summary>
		private IList<DTMFeatureId> m_dtmFeaturedIds = new List<DTMFeatureId>();

		#region Constructors


		/// <summary>
		/// Empty constructor
		/// </summary>
		protected GetCSlopeDTMCutFillMeshRule()
		{
		}

		/// <summary>
		/// Creates a new empty instance.
		/// </summary>
		/// <returns>The new instance.</returns>
		internal static GetCSlopeDTMCutFillMeshRule Create()
		{
			return new GetCSlopeDTMCutFillMeshRule();
		}

		/// <summary>
		/// Building rule for geometric boolean operation by two PolyfaceHeaders.
		/// </summary>
		/// <param name="civilModel">Civil model.</param>
		/// <param name="threeDSpace">Geometric space.</param>
		/// <param name="surfaceEntity">Mesh/Surface Reference Entity.</param>
		/// <param name="cslopeEntity">CSlope Entity.</param>
		/// <param name="objectSpace">The object space.</param>
		/// <param name="meshName">Mesh name.</param>
		/// <param name="featureFactory">Feature factory.</param>
		public GetCSlopeDTMCutFillMeshRule(CivilModel civilModel, ThreeDSpace threeDSpace, SurfaceEntity surfaceEntity, ConicSlopeEntity cslopeEntity, IObjectTracker objectSpace, string meshName, IFeatureFactory featureFactory)
			: base(civilModel)
    {
      if (null != cslopeEntity)
      {
        // The conic slope is registered as the target before the cut and fill step, which writes
        // into its mesh surface.
        AddDrivenTargetEntity((uint)TargetTags.TargetCSlopeEntity, cslopeEntity);
      }

			if (surfaceEntity != null)
      {
        AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceSurfaceEntity, surfaceEntity);
				var dtmEntity = surfaceEntity as DTMEntity;
				if (dtmEntity != null)
				{
					ConstructDTMSurface(threeDSpace, ref dtmEntity);
				}
				else
				{
					AddReferenceBooleanCutterReferenceEntity(surfaceEntity);
				}
      }
		  // cslopeEntity may be null here, as the check above allows.
		  var csMeshEntity = null != cslopeEntity ? cslopeEntity.MeshSurfEntity : null;
			// The cutter may be null if no surface was given, in which case the cut and fill step
			// below does nothing.
			GetCSlopeDTMFillMeshEntity(TargetDTMSurface as MeshSurfaceEntity, csMeshEntity);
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
		/// Returns target C slope surface entity containing constructed geometry.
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
    /// Returns target CSlope entity containing constructed geometry.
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
        return GetReferenceEntity<SurfaceEntity>((uint)ReferenceTags.ReferenceFillMeshCutter);
      }
    }

    public override GeometricEntity TargetGeometricEntity
    {
      get
      {
        return GetTargetEntity<GeometricEntity>(TargetEntityTag);
      }
    }

    /// <summary>
    /// UpdataConicSlope
    /// </summary>
    /// <param name="conicSlopeEntity">conicSlopeEntity</param>
    /// <param name="objectSpace">The object space.</param>
		public void UpdataConicSlope(ConicSlopeEntity conicSlopeEntity, IObjectTracker objectSpace)
    {
      if(null!=conicSlopeEntity)
      {
        var meshSurface = conicSlopeEntity.MeshSurfEntity;
        if(null!=meshSurface)
					TargetCSlopeEntity.SetMeshSurfaceEntity(meshSurface);
			 }
    }

		private void AddReferenceBooleanCutterReferenceEntity(SurfaceEntity booleanCutter)
		{
			if (null != booleanCutter)
				AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceFillMeshCutter, booleanCutter);
		}

		private void ConstructDTMSurface(ThreeDSpace geometricSpace, ref DTMEntity dtmEntity)
		{
			DTM clone = dtmEntity.DTM.Clone();
			clone.ConvertToDataState();
			// Features listed in DTMFeaturedIds are dropped from a clone, so the source terrain is
			// left unchanged.
			foreach (var featureId in m_dtmFeaturedIds)
				clone.DeleteFeatureById(featureId);
			clone.Triangulate();

			MeshElement mesh = new MeshElement(CivilDTM.CreatePolyface(clone));
			// An existing cutter is given the new geometry so that the reference stays the same
			// entity across evaluations.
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
		public IEnumerable<GeometricEntity> BooleanCutteeReferences
		{
			get
			{
				var templist = new List<SurfaceEntity>() { TargetCSlopeSurface };
				return templist;
			}
		}

		/// <summary>
		/// Boolean Cutter References.
		/// </summary>
		public IEnumerable<Entity> BooleanCutterReferences
		{
			get
			{
				return GetReferenceEntities((uint)ReferenceTags.ReferenceSurfaceEntity);
			}
		}

		/// <summary>
		/// Boolean Target References.
		/// </summary>
		public IEnumerable<Entity> BooleanTargetReferences
		{
			get
			{
				return GetTargetEntities((uint)TargetTags.TargetCSlopeEntity);
			}
		}
		#endregion

		#endregion

		#region Evaluation

    private void GetCSlopeDTMFillMeshEntity(MeshSurfaceEntity meshSurfaceEntity, MeshSurfaceEntity cslopeEntity)
    {
      //Construct the target geometry element.
      PolyfaceHeader fillMesh = null;
      PolyfaceHeader cutMesh = null;
      if (null == meshSurfaceEntity || null == cslopeEntity)
        return;
      // CutBelowFillAbove splits the slope sheet against the terrain; only the fill part, the
      // slope above the terrain, is kept.
      PolyfaceHeader.ComputeSingleSheetCutFill(meshSurfaceEntity.Surface.Polyface, cslopeEntity.Surface.Polyface, out cutMesh, out fillMesh,
          PolyfaceHeader.ComputeSingleSheetOption.CutBelowFillAbove);

      // When there is no fill, for example when the slope lies entirely below the terrain, the
      // existing slope mesh is left unchanged.
      if (fillMesh != null && TargetCSlopeEntity != null && BooleanCutteeReferences != null)
      {
        MeshElement meshElement = new MeshElement(fillMesh);

        if (meshElement != null)
        {
          TargetCSlopeEntity.MeshSurfEntity.AssignGeometry(meshElement);
          // Assigns the surface back to the entity so that the entity reflects the new geometry.
          TargetCSlopeEntity.SetMeshSurfaceEntity(TargetCSlopeEntity.MeshSurfEntity);
        }
      }
    }

    private void ConstructTarget(IObjectTracker objectSpace)
    {
      if (null != TargetCSlopeEntity)
      {
        #region DTMEntity Realize
        var meshSurfaceEntity = TargetCSlopeEntity.MeshSurfEntity;
        GetCSlopeDTMFillMeshEntity(TargetDTMSurface as MeshSurfaceEntity, meshSurfaceEntity);
        #endregion
      }
    }
    protected override uint TargetEntityTag
    {
      get { return (uint)TargetTags.TargetCSlopeEntity; }
    }

    /// <summary>
    /// Evaluate the rule, begin with constructing the target string and construct output/expected element geometry. 
    /// </summary>
    /// <param name="objectSpace">objectSpace.</param>
    protected override void EvaluateTarget(IObjectTracker objectSpace)
    {
      ConstructTarget(objectSpace as IObjectSpace);

      // With no target slope left, the rule deletes itself instead of persisting.
      if (null == TargetCSlopeEntity)
      {
        if (null != objectSpace)
          objectSpace.MarkForDeletion(this);
      }
      else
      {
        if (null != objectSpace)
          objectSpace.PersistChanges(this);
      }
    }

    #endregion
		protected override void CheckIntegrity(ModelIntegrityReport report)
		{
		}
  }
}
