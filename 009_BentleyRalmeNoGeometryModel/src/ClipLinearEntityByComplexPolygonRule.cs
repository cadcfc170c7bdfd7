using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// Clip Linear Entity by Polygon operation.
	/// </summary>
	public class ClipLinearEntityByComplexPolygonRule : EnhancedRule, ICheckIntegrityReporter
		{
		/// <summary>
		/// Constructor to be used by every derived rule implementation.
		/// </summary>
		/// <returns>A newly created rule that is not yet Migrateable.</returns>
		protected ClipLinearEntityByComplexPolygonRule() : base()
			{ }

		internal static ClipLinearEntityByComplexPolygonRule Create()
			{ return new ClipLinearEntityByComplexPolygonRule(); }

		#region Tags
		private enum ReferenceTags
			{
			ReferenceLinearEntity = 1, // LinearEntity
			ReferenceComplexPolygon = 2// ComplexPolygon
			}

		private enum TargetTag
			{
			ClippedEntity = 1 // LinearEntity
			}
		#endregion

		/// <summary>
		/// Constructor for the rule.
		/// </summary>
		/// <param name="civilModel">The civil model.</param>
		/// <param name="linearEntity">The linear entity.</param>
		/// <param name="polygon">The polygon.</param>
		/// <param name="objectSpace">The object space.</param>
		public ClipLinearEntityByComplexPolygonRule(CivilModel civilModel, LinearEntity linearEntity, ComplexPolygon polygon, IObjectTracker objectSpace) : base(civilModel)
			{
			AddMandatoryReferenceEntity((uint)ReferenceTags.ReferenceLinearEntity, linearEntity);
			// The polygon is not mandatory at creation, but CheckIntegrity still reports its
			// absence as an error.
			AddNotMandatoryReferenceEntity((uint)ReferenceTags.ReferenceComplexPolygon, polygon, false);
			}

		/// <summary>
		/// Gets the linear entity reference.
		/// </summary>
		public LinearEntity LinearEntityReference
			{
			get { return GetReferenceEntity<LinearEntity>((uint)ReferenceTags.ReferenceLinearEntity); }
			}
		/// <summary>
		/// Gets the linear entity result.
		/// </summary>
		public LinearEntity TargetLinearEntity
			{
			// The target tag is read here but never assigned in the code shown, so this can return
			// null.
			get { return GetTargetEntity<LinearEntity>((uint)TargetTag.ClippedEntity); }
			}

		/// <summary>
		/// Gets the complex polygon reference.
		/// </summary>
		public ComplexPolygon ComplexPolygonReference
			{
			get { return GetReferenceEntity<ComplexPolygon>((uint)ReferenceTags.ReferenceComplexPolygon); }
			}

		/// <summary>
		/// Gets the evaluation mode (event driven, inline, lazy) of the rule.
		/// </summary>
		/// <value>
		/// The evaluation mode.
		/// </value>
		public override EvaluationMode EvaluationMode
			{ get { return EvaluationMode.Lazy; } }

		/// <summary>
		/// External call to evaluate the rule.
		/// </summary>
		/// <param name="objectSpace">The object space in which any initial object changes are made.</param>
		/// <param name="changeEvents">A list of events that occurred prior to the call to Evaluate().</param>
		/// <param name="info">This is really only intended for internal use by client code that wants to display dependency cycle information for failed evaluations.</param>
		/// <returns>A report of the evaluation.</returns>
		protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
			{
			// Evaluating this rule only marks it for deletion and persists that change, so no
			// clipped target is produced here.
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
			if (LinearEntityReference == null)
				report.AddLog(true, this, " : Missing LinearEntityReference.");
			if (ComplexPolygonReference == null)
				report.AddLog(true, this, " : Missing ComplexPolygonReference.");
			}
		}
	}
