using System;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Formatting.DialogFormatting;
using Bentley.GeometryNET;
using static Bentley.RalmeNo.LinearGeometry.LinearUtilities;
using ProfileElement = Bentley.RalmeNo.LinearGeometry.ProfileElement;
using Point = Bentley.RalmeNo.LinearGeometry.Regression.Point;
using SingleElementVerticalFlags = Bentley.RalmeNo.LinearGeometry.Regression.SingleElementVerticalFlags;
using VerticalFlags = Bentley.RalmeNo.LinearGeometry.Regression.VerticalFlags;

namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>
	/// Implements rule that computes a best fit profile from a referenced profile center.
	/// </summary>
	public class BestFitProfileRule : BaseProfileByRangeOffsetRule
	{
        #region Internal
        /// <summary>
        /// Default Constructor internals used 
        /// </summary>
        internal static BestFitProfileRule Create()
	    {
            return new BestFitProfileRule();
	    }

		/// <summary>
		/// Default constructor
		/// </summary>
		protected BestFitProfileRule() { }
		#endregion

		#region Constructor
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="civilModel">: The CivilModel</param>
		/// <param name="referenceLinearEntity">Specifies the takeoff line as a vector</param>
		/// <param name="referenceProfileCenter">Specifies the referenced profile center</param>
		/// <param name="distanceDefinition">Specifieds the range definition parameters</param>
		/// <param name="crestLength">Specifies tangent length for the crest portion of the best fit</param>
		/// <param name="sagLength">Specifies tangent length for the sag portion of the best fit</param>
		/// <param name="minimumLength">Specifies the minimum length for the best fit tangets</param>
		/// <param name="upperEnvelope">Specifies the upper envelope used for the best fit</param>
		/// <param name="lowerEnvelope">Specifies the lower envelope used for the best fit</param>
		/// <param name="factory">The geometry factory</param>
		public BestFitProfileRule(CivilModel civilModel, LinearEntity2d referenceLinearEntity, ProfileEntity referenceProfileCenter, DistanceDefinition distanceDefinition,
														DistanceEntry crestLength, DistanceEntry sagLength, DistanceEntry minimumLength, DeltaZEntry upperEnvelope, DeltaZEntry lowerEnvelope, BaseProfileEntityFactory factory)
			: base(civilModel, referenceLinearEntity, new DeltaZEntry(0), distanceDefinition)
		{
		    // Replacing the local parameter here does not affect what was already passed to the
		    // base constructor.
		    if (distanceDefinition == null)
		        distanceDefinition = new DistanceDefinition();

            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedProfileCenter, referenceProfileCenter);
            AddEntry((uint)RuleEntryTag.DesirableCrestLength, crestLength);
		    AddEntry((uint)RuleEntryTag.DesirableSagLength, sagLength);
		    AddEntry((uint)RuleEntryTag.MinimumLength, minimumLength);
		    AddEntry((uint)RuleEntryTag.UpperEnvelope, upperEnvelope);
		    AddEntry((uint)RuleEntryTag.LowerEnvelope, lowerEnvelope);

			// The option is set before CreateGeometry so the first construction takes the matching
			// branch. The field initialiser already defaults to multi-element, so the
			// single-element constructor must override it.
			BestFit.Value = BestFitProfileOption.MultiElementBestFit;
			CreateGeometry(factory, false);
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="civilModel">: The CivilModel</param>
		/// <param name="referenceLinearEntity">Specifies the takeoff line as a vector</param>
		/// <param name="referenceProfileCenter">Specifies the referenced profile center</param>
		/// <param name="distanceDefinition">Specifieds the range definition parameters</param>
		/// <param name="factory">The geometry factory</param>
		public BestFitProfileRule(CivilModel civilModel, LinearEntity2d referenceLinearEntity, ProfileEntity referenceProfileCenter, DistanceDefinition distanceDefinition,
				BaseProfileEntityFactory factory)
            : base(civilModel, referenceLinearEntity, null, distanceDefinition)
		{
		    if (distanceDefinition == null)
		        distanceDefinition = new DistanceDefinition();

            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedProfileCenter, referenceProfileCenter);

			BestFit.Value = BestFitProfileOption.SingleElementBestFit;
			CreateGeometry(factory, false);
		}
		#endregion

		#region Tags
		private enum ReferenceTag
		{
			/// <summary>
			/// The Profile Referenced blank geometry entity, used to get geometry reference
			/// </summary>
			ReferencedProfileCenter = 5,
		}

		/// <summary>
		/// Rule entry tags
		/// </summary>
		private enum RuleEntryTag
		{
			/// <summary>
			/// The DesirableCrestLength entry tag.
			/// </summary>
			DesirableCrestLength = 10,

			/// <summary>
			/// The DesirableSagLength entry tag.
			/// </summary>
			DesirableSagLength = 11,

			/// <summary>
			/// The MinimumLength entry tag.
			/// </summary>
			MinimumLength = 12,

			/// <summary>
			/// The UpperEnvelope entry tag.
			/// </summary>
			UpperEnvelope = 13,

			/// <summary>
			/// The LowerEnvelope entry tag.
			/// </summary>
			LowerEnvelope = 14,
		}
		#endregion

		#region Entries
	    private OptionEntry<BestFitProfileOption> m_bestFit = new OptionEntry<BestFitProfileOption>(BestFitProfileOption.MultiElementBestFit);

		/// <summary>
		/// Gets the BestFit param .
		/// </summary>
		public OptionEntry<BestFitProfileOption> BestFit { get { return m_bestFit; } set { m_bestFit = value; } }
		
		/// <summary>
		/// The Profile upper envelope
		/// </summary>
		public DeltaZEntry UpperEnvelope { get { return (DeltaZEntry)GetEntry((uint)RuleEntryTag.UpperEnvelope); } }

		/// <summary>
		/// The Profile lower envelope
		/// </summary>
		public DeltaZEntry LowerEnvelope { get { return (DeltaZEntry)GetEntry((uint)RuleEntryTag.LowerEnvelope); } }

		/// <summary>
		/// The desirable profile crest length
		/// </summary>
		public DistanceEntry DesirableCrestLength { get { return (DistanceEntry)GetEntry((uint)RuleEntryTag.DesirableCrestLength); } }

		/// <summary>
		/// The desirable profile sag length
		/// </summary>
		public DistanceEntry DesirableSagLength { get { return (DistanceEntry)GetEntry((uint)RuleEntryTag.DesirableSagLength); } }

		/// <summary>
		/// The minimum profile length for PVI
		/// </summary>
		public DistanceEntry MinimumLength { get { return (DistanceEntry)GetEntry((uint)RuleEntryTag.MinimumLength); } }

		#endregion

		#region Properties
		/// <summary>
		/// Gets the profile center used for regression.
		/// </summary>
		public ProfileEntity ReferenceProfileCenter
		{
			get { return GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ReferencedProfileCenter); }
		}

		/// <summary>
		/// Gets the Project feautrized entity for this rule.
		/// </summary>
		/// <value>The to project feautrized entity.</value>
		public override FeaturizedEntity ToProjectFeaturizedEntity { get { return null; } }
		#endregion

		#region Overrides
		/// <summary>
		/// Computes the best fit profile geometry from the vertices of the referenced profile center.
		/// </summary>
		/// <param name="closedPlanGeometry">True if planar geometry is a closed loop</param>
		/// <param name="profileSpaceRange">Profile space range offset</param>
		protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
		{
			ProfileElement profileElem = null;

			// Only a valid profile center is sampled; otherwise no geometry is produced.
			if (ReferenceProfileCenter.State != State.Valid)
				return null;

			// get a sample of vertices
			DPoint3d[] vertices = ReferenceProfileCenter.ProfileGeometry.LineStringVertices;
			if (vertices == null)
				return null;

			switch (this.BestFit.Value)
			{
				case BestFitProfileOption.MultiElementBestFit:
					// Missing entries fall back to an envelope of 5.0 above and 0.0 below, crest
					// and sag lengths of 100.0, and a minimum length of 50.0.
					double upperEnvelope = UpperEnvelope?.Value ?? 5.0,
						lowerEnvelope = LowerEnvelope?.Value ?? 0.0,
						desrCrestLength = DesirableCrestLength?.Value ?? 100.0,
						desrSagLength = DesirableSagLength?.Value ?? 100.0,
						minLength = MinimumLength?.Value ?? 50.0;

					int flags = (int)VerticalFlags.FinalElementMustBeVertical;
					// Decimation is requested only when all three lengths are exactly zero.
					if (desrCrestLength == 0 && desrSagLength == 0 && minLength == 0)
						flags |= (int)VerticalFlags.Decimate;
					// A reference is treated as closed if its flag says so, if its type is a
					// closed complex or closed line string, or if it is an arc sweeping a full
					// turn or more (|sweep| ≥ 2π), so the fit wraps around.
					if (this.ReferenceGeometry.IsClosed)
						flags |= (int)VerticalFlags.ReferenceClosedLinear;
					else if (this.ReferenceGeometry is Bentley.RalmeNo.LinearGeometry.ClosedLinearComplex)
						flags |= (int)VerticalFlags.ReferenceClosedLinear;
					else if (this.ReferenceGeometry is Bentley.RalmeNo.LinearGeometry.ClosedLineString)
						flags |= (int)VerticalFlags.ReferenceClosedLinear;
					else if (this.ReferenceGeometry is Bentley.RalmeNo.LinearGeometry.CircularArc && Math.Abs(((Bentley.RalmeNo.LinearGeometry.CircularArc)this.ReferenceGeometry).SweepAngle) >= 2 * Math.PI)
						flags |= (int)VerticalFlags.ReferenceClosedLinear;
					flags |= (int)VerticalFlags.ReplaceAnyExistingEvaluation; // MUST REPLACE ANY EXISTING GEOMETRY IN ORDER TO PROPAGATE CHANGES IN REFERENCE
					// Any failure in the regression is swallowed and leaves profileElem null, so
					// the rule produces no geometry instead of throwing.
					try
					{
						profileElem = Bentley.RalmeNo.LinearGeometry.Regression.Manager.Instance.ComputeVerticalRegression(vertices, upperEnvelope, lowerEnvelope,
							desrCrestLength, desrSagLength, minLength, (VerticalFlags)flags);
					}
					catch
					{
					}
					break;
				case BestFitProfileOption.SingleElementBestFit:
					double offsetBefore = 0.0, offsetAfter = 0.0;
					SingleElementVerticalFlags singleFlags = SingleElementVerticalFlags.FinalElementMustBeVertical | SingleElementVerticalFlags.ReplaceAnyExistingEvaluation;
					// Define sample points for regression
					Point[] pts = vertices.Select(point =>
					{
						// Every vertex gets the same weight of 10.0 and a zero offset, so all
						// samples count equally.
						return new Point { Point = point, Weight = 10.0, Offset = 0 };
					}).ToArray();
					profileElem = Bentley.RalmeNo.LinearGeometry.Regression.Manager.Instance.ComputeSingleElementVerticalRegression(pts, offsetBefore, offsetAfter, singleFlags, 0.0, 0.0);
					break;
			}

			// A fitted element with zero length is treated as no result.
			if (profileElem != null && profileElem.Length == 0)
				return null;

			return profileElem;
		}
		/// <summary>
		/// The CheckIntegrity evaluation.
		/// </summary>
		/// <param name="report">Report of model integrity state.</param>
		protected override void CheckIntegrity(ModelIntegrityReport report)
		{
			base.CheckIntegrity(report);
			// Length and envelope entries are required only for the multi-element fit; the
			// single-element constructor never adds them.
			switch (this.BestFit.Value)
			{
				case BestFitProfileOption.MultiElementBestFit:
					if (ReferenceProfileCenter == null)
						report.AddLog(true, this, " : Missing ReferenceProfileCenter.");
					if (LowerEnvelope == null)
						report.AddLog(true, this, " : Missing LowerEnvelope.");
					if (UpperEnvelope == null)
						report.AddLog(true, this, " : Missing UpperEnvelope.");
					if (MinimumLength == null)
						report.AddLog(true, this, " : Missing MinimumLength.");
					if (DesirableSagLength == null)
						report.AddLog(true, this, " : Missing DesirableSagLength.");
					if (DesirableCrestLength == null)
						report.AddLog(true, this, " : Missing DesirableCrestLength.");
					break;
				case BestFitProfileOption.SingleElementBestFit:
					if (ReferenceProfileCenter == null)
						report.AddLog(true, this, " : Missing ReferenceProfileCenter.");
					break;
			}
		}
		#endregion
	}
}
