using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.LinearGeometry;
using System.Collections.Generic;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// Clip mesh by polygon operation.
	/// </summary>
	public class ClipSurfaceEntityByComplexPolygonRule : BaseGeometricRule
		{
		private enum ReferenceTags
			{
			ReferenceSurfaceEntity = 1, // SurfaceEntity
			ReferenceComplexPolygon = 2// ComplexPolygon
			}

		private enum TargetTags
			{
			TargetGeometry = 0x1// SurfaceEntity
			}

		/// <summary>
		/// Constructor to be used by every derived rule implementation.
		/// </summary>
		/// <returns>A newly created rule that is not yet Migrateable.</returns>
		protected ClipSurfaceEntityByComplexPolygonRule() : base()
			{}

		internal static ClipSurfaceEntityByComplexPolygonRule Create()
			{return new ClipSurfaceEntityByComplexPolygonRule();}

		/// <summary>
		/// Constructor for the rule.
		/// </summary>
		/// <param name="civilModel">The civil model.</param>
		/// <param name="surfaceEntity">The base mesh that will be clipped.</param>
		/// <param name="polygon">The polygon by which to clip the base mesh.</param>
		/// <param name="objectSpace">The object space.</param>
		public ClipSurfaceEntityByComplexPolygonRule(CivilModel civilModel, SurfaceEntity surfaceEntity, ComplexPolygon polygon, IObjectTracker objectSpace)
				: base(civilModel)
			{
			AddMandatoryReferenceEntity((uint)ReferenceTags.ReferenceSurfaceEntity, surfaceEntity);
			// The polygon is not mandatory, so it can be absent. CheckIntegrity still logs its
			// absence as an error.
			AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceComplexPolygon, polygon, false);
			}

		/// <summary>
		/// Gets the reference surface entity that defines the base mesh that will be clipped.
		/// </summary>
		/// <value>
		/// The surface entity reference.
		/// </value>
		public SurfaceEntity SurfaceEntityReference
			{
			get {return GetReferenceEntity<SurfaceEntity>((uint)ReferenceTags.ReferenceSurfaceEntity);}
			}

		/// <summary>
		/// Gets the target surface entity that is the clipped mesh..
		/// </summary>
		/// <value>
		/// The surface entity reference.
		/// </value>
		public SurfaceEntity TargetSurfaceEntity
			{
			get { return TargetEntity as SurfaceEntity; }
			}
		/// <summary>
		/// Gets the complex polygon reference.
		/// </summary>
		/// <value>
		/// The complex polygon reference.
		/// </value>
		public ComplexPolygon ComplexPolygonReference
			{
			get {return GetReferenceEntity<ComplexPolygon>((uint)ReferenceTags.ReferenceComplexPolygon);}
			}

		/// <summary>
		/// Gets the evaluation mode (event driven, inline, lazy) of the rule.
		/// </summary>
		/// <value>
		/// The evaluation mode.
		/// </value>
		public override Objects.RuleManagement.EvaluationMode EvaluationMode
			{get {return Objects.RuleManagement.EvaluationMode.Lazy;}}

		/// <summary>
		/// External call to evaluate the rule.
		/// </summary>
		/// <param name="objectSpace">The object space in which any initial object changes are made. If an evaluated rule expects to create any new ECObject instance or
		/// relationship, then it must use the read/write interfaces provided in IObjectTracker and an exception will be thrown if the model does not provide the correct interface.</param>
		/// <param name="changeEvents">A list of events that occurred prior to the call to Evaluate() (to allow clients to understand what caused a rule
		/// to be evaluated).</param>
		/// <param name="info">This is really only intended for internal use by client code that wants to display dependency cycle information for failed evaluations.</param>
		/// <returns>A report of the evaluation.</returns>
		protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
			{
			// Evaluating this rule only marks it for deletion and persists that change. No
			// clipping happens here, and EvaluateTarget is empty.
			if (null != objectSpace)
				objectSpace.MarkForDeletion(this);
			// Save it before we say we are done
			if (null != objectSpace)
				objectSpace.PersistChanges(this);
			return new RuleEvaluationReport(RuleProcessingStatus.Success);
			}

		/// <summary>
		/// Check the integrity of the model at rule level, i.e. whether all needed references are unambiguously or at all defined.
		/// </summary>
		/// <remarks>
		/// This method can be invoked by a client to determine modelling errors within a rule.
		/// Overriders must not do anything, that would change any important state/propery of the object.
		/// </remarks>
		protected override void CheckIntegrity(ModelIntegrityReport report)
			{
			if(SurfaceEntityReference == null)
				{
				report.AddLog(true, this, " : Missing SurfaceEntityReference.");
				}

			if(ComplexPolygonReference == null)
				{
				report.AddLog(true, this, " : Missing ComplexPolygonReference.");
				}
			}
		/// <summary>
		/// Gets the the target tag of the target surface entity.
		/// </summary>
		/// <value>
		/// This will always return 1
		/// </value>
		protected override uint TargetEntityTag
			{
			// Tag 1 is fixed, so it never collides with the negative status tags.
			get { return (uint)TargetTags.TargetGeometry; }
			}

		/// <summary>
		/// Evaluate the target.
		/// </summary>
		/// <param name="objectSpace"></param>
		protected override void EvaluateTarget(IObjectTracker objectSpace)
			{
			}

		/// <summary>
		/// Gets the target entity.
		/// </summary>
		/// <value>
		/// The target entity.
		/// </value>
		public override GeometricEntity TargetGeometricEntity
			{
			get { return TargetSurfaceEntity; }
			}
		}
	}
