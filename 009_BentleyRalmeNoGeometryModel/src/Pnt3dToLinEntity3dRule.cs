using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Formatting.DialogFormatting;

namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>
	/// Pnt3dToLinEntity3dRule
	/// 3D Point which computes the elevation via an offset from the height of the point on the perpendicular of a linear element at distance.
	/// </summary>
	public class Pnt3dToLinEntity3dRule : Pnt3dVerticalRule
	{
		#region internals

		/// <summary>
		/// Internal Create
		/// </summary>
		/// <returns>Pnt3dToLinEntity3dRule</returns>
		internal static new Pnt3dToLinEntity3dRule Create()
		{
			return new Pnt3dToLinEntity3dRule();
		}

		/// <summary>
		/// Default Constructor.
		/// </summary>
		protected Pnt3dToLinEntity3dRule() { }
		#endregion

		#region Constructors
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="civilModel">The CivilModel.</param>
		/// <param name="referenceElement">The reference element.</param>
		/// <param name="offsetHeight">Specifies the elevation offset.</param>
		/// <param name="targetPoint">The target point entity.</param>
		public Pnt3dToLinEntity3dRule(CivilModel civilModel, LinearEntity referenceElement, DistanceEntry offsetHeight, PointEntity3d targetPoint)
			: base(civilModel, targetPoint)
		{
			AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, referenceElement);
			AddEntry((uint)EntryTag.OffsetHeight, offsetHeight);
		}
		#endregion

		#region Tags
		private enum ReferenceTag
		{
			/// <summary>
			/// The referenced elemnt entity.
			/// </summary>
			ReferencedElement = 1,
		}

		/// <summary>
		/// Rule entries tags.
		/// </summary>
		public enum EntryTag
		{
			/// <summary>
			/// Offset entry tag
			/// </summary>
			OffsetHeight = 2,
		}
		#endregion

		#region Entries
		/// <summary>
		/// Gets the offast height entry.
		/// </summary>
		/// <value>
		/// The offset height.
		/// </value>
		public DistanceEntry OffsetHeight { get { return (DistanceEntry)GetEntry((uint)EntryTag.OffsetHeight); } }
		#endregion

		#region Properties
		/// <summary>
		/// Referenced LinearEntity2dInPlan as LinearEntity2dInPlan
		/// </summary>
		private LinearEntity2dInPlan ReferenceAsLinearEntity2dInPlan
		{
			get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferencedElement); }
		}

		/// <summary>
		/// Referenced LinearEntity3d :
		/// - the active 3d element of the referenced plan element when there is one
		/// - otherwise the reference itself as a 3d element
		/// </summary>
		public LinearEntity3d ReferenceLinearEntity3d
		{
			get
			{
				LinearEntity2dInPlan referenceAsEntity2dInPlan = ReferenceAsLinearEntity2dInPlan;
				// When the reference is a plan element that has an active 3d element, that 3d
				// element is used; otherwise the same tag is read back as a 3d element, so one
				// reference slot serves both kinds.
				if (referenceAsEntity2dInPlan != null && referenceAsEntity2dInPlan.ActiveLinearEntity3d != null)
					return referenceAsEntity2dInPlan.ActiveLinearEntity3d;
				return GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferencedElement);
			}
         }
		#endregion

		/// <summary>
		/// Perform the actual target evaluation.
		/// </summary>
		/// <param name="objectSpace">A local object space for processing (can be null).</param>
		protected override void EvaluateTarget(IObjectTracker objectSpace)
		{
			SetElevation(objectSpace, ConstructTarget(ReferenceLinearEntity3d));
		}

		protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
		{
			// Asking for the active 3d geometry of the plan reference makes changes to its 3d data
			// re-trigger this rule, not just changes to its plan shape.
			if (entity == ReferenceAsLinearEntity2dInPlan)
				return Linear2dReferenceInterest.Active3dGeometry;
			return base.GetLinear2dReferenceInterest(entity);
		}

		#region Evaluate related
		/// <summary>
		/// Construct the point thanks to references and specified offset.
		/// </summary>
		/// <returns> the Ordinate</returns>
		/// <param name="referenceElement"> Reference element </param>
		private double ConstructTarget(LinearEntity3d referenceElement)
		{
			// A missing 3d reference yields 0.0 instead of throwing.
			if (referenceElement == null)
				return 0.0;

			// The active profile takes precedence over a linear point collection; the station
			// comes from projecting the target perpendicular to the plan geometry, so a target at
			// station 40 takes the profile height at X = 40.
			if (referenceElement.ParentActiveLinearEntity2dInPlan != null && referenceElement.ParentActiveLinearEntity2dInPlan.ActiveProfileBaseGeometry != null)
			{
				Bentley.RalmeNo.LinearGeometry.LinearPoint pt = referenceElement.ParentActiveLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular(TargetPoint.Coordinates);
				return referenceElement.ParentActiveLinearEntity2dInPlan.ActiveProfileBaseGeometry.GetYAtX(pt.DistanceAlong) + OffsetHeight.Value;
			}
			else if (referenceElement.ParentActiveLinearEntity2dInPlan != null && referenceElement.ParentActiveLinearEntity2dInPlan.ActiveLinearPointCollection != null)
			{
				Bentley.RalmeNo.LinearGeometry.LinearPoint pt = referenceElement.PlanGeometry.ProjectPointOnPerpendicular(TargetPoint.Coordinates);
				return referenceElement.ParentActiveLinearEntity2dInPlan.ActiveLinearPointCollection.GetZAtDistance(pt.DistanceAlong) + OffsetHeight.Value;
			}
			// With neither a profile nor a point collection the result is 0; the offset height
			// entry is applied in both branches above.
			return 0;

		}
		#endregion

		/// <summary>
		/// The CheckIntegrity evaluation.
		/// </summary>
		/// <param name="report">Report of model integrity state.</param>
		protected override void CheckIntegrity(ModelIntegrityReport report)
		{
		}
	}
}
