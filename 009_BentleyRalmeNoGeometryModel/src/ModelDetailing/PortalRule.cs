#region Using directives

using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Solids;
using Bentley.GeometryNET;

#endregion

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
	/// <summary>
	/// Portal rule.
	/// </summary>
	/// <remarks>
	/// <para>
	/// References:
	/// 1 - LinearEntity - reference alignment;
	/// 2 - DistanceAlong - station;
	/// 3 - Angle - rotation;
	/// 4 - Double - elevation.
	/// 
	/// Targets:
	/// 1 - PortalEntity;
	/// 
	/// </para>
	/// </remarks>
	public class PortalRule : EnhancedRule
	{
		#region Constructors
		protected PortalRule()
		{ }

		internal static PortalRule Create()
		{
			return new PortalRule();
		}

		public PortalRule(CivilModel civModel, GeometricSpace geomSpace, ModelDetailingModel mdModel, LinearEntity referenceLine, string name, DistanceAlongEntry station, DoubleEntry elevation, AngleEntry rotation, ParametricCellEntity pcEntity, IObjectTracker objectSpace, IFeatureFactory featureFactory)
			: base(civModel)
		{
			// The portal is added to the model's name set first, so the rule targets an entity
			// that already belongs to the detailing model.
			PortalEntity portal = mdModel.PortalEntityNameSet.Add(name, geomSpace);

			// Points the portal back at this rule, which lets other rules reach the alignment and
			// station through the portal's Rule.
			portal.RuleHolder.ObjectReference = this;
			AddMandatoryTargetEntity((uint)TargetTags.TargetPortalEntity, portal);
			// A null alignment is allowed here; CreateTransform3d reads ReferenceLine, so the
			// target is then not constructed.
			if (referenceLine != null)
			{
				AddMandatoryReferenceEntity((uint)ReferenceTags.ReferenceAligment, referenceLine);
			}
			AddEntry((uint)ReferenceTags.ReferenceStation, station);
			AddEntry((uint)ReferenceTags.ReferenceAngle, rotation);
			AddEntry((uint)ReferenceTags.ReferenceElevation, elevation);
			// The parametric cell has to be attached before ConstructTarget, which reads it
			// through the portal to build the meshes and outlines.
			this.TargetPortalEntity.ParametricCellHolder.ObjectReference = pcEntity;
			if (referenceLine != null)
			{
				ConstructTarget(objectSpace, geomSpace, featureFactory);
			}
		}
		#endregion

		#region Rule Inputs, Outputs and Expected Entities

		/// <summary>
		/// Returns linear entity of the reference geometry.
		/// </summary>
		public LinearEntity ReferenceLine
		{
			get { return GetReferenceEntity<LinearEntity>((uint)ReferenceTags.ReferenceAligment); }
		}

		/// <summary>
		/// Returns DistanceAlong entry holding the DistanceAlongHolder value.
		/// </summary>
		public DistanceAlongEntry Station
		{
			get { return GetEntry((uint)ReferenceTags.ReferenceStation) as DistanceAlongEntry; }
		}

		/// <summary> Returns Rotation value.
		/// </summary>
		public AngleEntry Rotation
		{
			get { return GetEntry((uint)ReferenceTags.ReferenceAngle) as AngleEntry; }
		}

		/// <summary>
		/// Returns Elevation value.
		/// </summary>
		public DoubleEntry Elevation
		{
			get { return GetEntry((uint)ReferenceTags.ReferenceElevation) as DoubleEntry; }
		}

		/// <summary>
		/// Returns target portal containing constructed geometry.
		/// </summary>
		public PortalEntity TargetPortalEntity
		{
			get { return GetTargetEntity<PortalEntity>((uint)TargetTags.TargetPortalEntity); }
		}

		#endregion

		private enum TargetTags
		{
			TargetParametricCellEntity,
			TargetPortalEntity
		}

		private enum ReferenceTags
		{
			ReferenceAligment,
			ReferenceStation,
			ReferenceAngle,
			ReferenceElevation
		}

		#region Constructing Target

		/// <summary>
		/// Constructs a surface and Line based on the parametric cell.
		/// </summary>
		/// <param name="objectSpace">The object space.</param>
		/// <param name="geometricSpace">The geometric space.</param>
		/// <param name="featureFactory">The feature factory</param>
		private void ConstructTarget(IObjectTracker objectSpace, GeometricSpace geometricSpace, IFeatureFactory featureFactory)
		{
			//Necessary to avoid dependency cycle while evalutating
			ParametricCellEntity pc = this.TargetPortalEntity.ParametricCellEntity;
			// Marked as internal construction so the source cell is used only as input and is not
			// treated as displayed output.
			pc.GeometryClass = GeometryClass.InternalConstruction;
			DTransform3d transform3d = CreateTransform3d();

			if (null == featureFactory)
			{
				featureFactory = new DefaultFeatureFactory();
			}

			// Old surfaces are removed before meshes are rebuilt, so that repeated evaluation does
			// not stack copies.
			TargetPortalEntity.RemoveSurface(objectSpace);

			List<PolyfaceHeader> meshList = new List<PolyfaceHeader>();
			if (!ParametricCellHelper.GetInstance().GetMeshFormParametricCell(pc.ParametricCellElement, meshList))
			{
				// When no mesh can be extracted, the method stops here, so the outlines are
				// neither removed nor rebuilt.
				return;
			}

			foreach (PolyfaceHeader mesh in meshList)
			{
				string nameInfo = "PortalMesh";
				//Transform Mesh
				mesh.Transform(ref transform3d, false);
				MeshElement meshGeometry = new MeshElement(mesh);
				TargetPortalEntity.AddMeshSurface(nameInfo, meshGeometry, featureFactory);
			}

			// Old linears are removed only after the meshes have been rebuilt, so an empty outline
			// list still leaves the new surfaces in place.
			TargetPortalEntity.RemoveLinear(objectSpace);

			List<CurveVector> outlinelist = new List<CurveVector>();

			if (!ParametricCellHelper.GetInstance().GetCurveVectorFromParametricCell(pc.ParametricCellElement, outlinelist))
			{
				return;
			}

			foreach (CurveVector line in outlinelist)
			{
				// Outlines always use a fresh default factory, so settings carried over from the
				// mesh surfaces never reach them.
				DefaultFeatureFactory featureFactory2 = new DefaultFeatureFactory();
				string nameInfo = "OutlineLineString";
				line.Transform(transform3d);
				LinearElement lineGeometry = LinearElement.CreateFromCurveVector(line, true);
				TargetPortalEntity.AddLinear3d(nameInfo, lineGeometry, featureFactory2);
			}
		}

		/// <summary>
		/// Return a transfrom matrix for Portal.
		/// </summary>
		/// <returns>A new tranform matrix.</returns>
		private DTransform3d CreateTransform3d()
		{
			DTransform3d transform3d;
			transform3d = new DTransform3d();

			// The reference must be a LinearEntity2dInPlan, otherwise the cast yields null and
			// this line throws. The zero offset places the point on the alignment itself.
			LinearPoint point = (this.ReferenceLine as LinearEntity2dInPlan).BaseGeometry.GetPointAtDistanceOffset(Station.Value, 0);
			DPoint3d tranform3DPoint = point.Coordinates;
			// Z is the active profile height at the station plus the elevation offset. For
			// example, a profile value of 100 at the station with an elevation of 2.5 gives Z =
			// 102.5.
			tranform3DPoint.Z = ((ReferenceLine as LinearEntity2dInPlan).ActiveProfileEntity.ProfileGeometry.GetYAtX(Station.Value)) + Elevation.Value;
			transform3d.Translation = tranform3DPoint;

			// The angle is the user rotation plus 90 degrees, minus the tangent's angle to +X, so
			// a rotation of 0 is always measured relative to the alignment direction.
			DMatrix3d rotMatrix = DMatrix3d.XYRotation(Angle.FromRadians(Rotation.Value) + Angle.FromRadians(Math.PI / 2) - point.TangentVector.AngleToXY(new DVector3d(1, 0, 0)));
			transform3d.Matrix = rotMatrix;
			return transform3d;
		}

		#endregion

		#region Evaluation

		/// <summary>
		/// Only the first Modified change triggers a rebuild. Any other set of changes reports
		/// LogicalBreak.
		/// </summary>
		protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
		{
			foreach (ObjectChangeInfo change in changeEvents)
			{
				if (change.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified)
				{
					DefaultFeatureFactory featureFactory = new DefaultFeatureFactory();
					if (null != TargetPortalEntity)
					{
						IEnumerable<MeshSurfaceEntity> meshList = TargetPortalEntity.GetMeshSurfaceEntities();
						// The factory takes the object settings of the last mesh surface, so a
						// rebuild keeps the existing symbology.
						foreach (MeshSurfaceEntity meshSuface in meshList)
						{
							featureFactory.ObjectSettings = meshSuface.ObjectSettings;
						}
					}
					ConstructTarget(objectSpace, this.TargetPortalEntity.GeometricSpace, featureFactory);
					objectSpace.PersistChanges(this);
					return (new RuleEvaluationReport(RuleProcessingStatus.Successful));
				}
			}
			return (new RuleEvaluationReport(RuleProcessingStatus.Stopped));
		}

		/// <summary>
		/// Determines whether a rule has impact for a given change.
		/// </summary>
		/// <param name="changeInfo">The change info.</param>
		/// <returns>
		/// true if the rule has an impact for the given change; otherwise, false.
		/// </returns>
		protected override bool HasImpact(ObjectChangeInfo changeInfo)
		{
			// The rule's own portal counts only when its parametric-cell relationship changes;
			// every other change is treated as having impact.
			if (changeInfo.CLRObject == this.TargetPortalEntity)
			{
        if ((changeInfo.IsOnRelationship) && (changeInfo.RelationshipChangeInfo.RelationClass.Name == EC.Constants.REL_Portal_ParametricCell))
        {
          return true;
        }
        else
        {
          return false;
        }
			}
			return true;
		}

		#endregion

		protected override void CheckIntegrity(ModelIntegrityReport report)
		{
		}
	}
}
