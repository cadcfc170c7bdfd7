using System;
using System.Collections.Generic;
using Bentley.TerrainModelNET;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry.SmartFeature;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Visitor;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// A rule for creating pond in 3d geometric model
	/// </summary>
	public class LinEnt3dByVolumeRule : BaseLinEnt3dRule
		{
		#region Entries And Reference Definitions

		private enum ReferenceTags
			{
			ReferenceElement = 1
			}

		#region Entries

		private enum EntryTags
			{
			TargetVolume = 1,
			SideSlope = 2,
			FreebandHeight = 3
			}

		#endregion		//Entries

		#region Errors

		private enum ErrorTags
			{
			/// <summary>
			/// These numbers are the status tags used to add and clear the rule's warnings, so each
			/// must stay unique within this rule.
			/// </summary>
			TargetVolumeLessThanPondBoundary = 100,
			TargetVolumeExceedsPondMaxVolume = 200,
			UnknownError = 300
			}
		#endregion

		#endregion		// EntriesAndReferenceDefinitions

		/// <summary>
		/// Always is the default, so the pond is rebuilt on every model change until
		/// SetEvaluationMode changes it.
		/// </summary>
		private EvaluationMode m_mode = EvaluationMode.Always;
		/// <summary>
		/// Until the first evaluation, LastResult reports UnknownError.
		/// </summary>
		private DTMPondDesignCriteria.DTMPondResult m_lastResult = DTMPondDesignCriteria.DTMPondResult.UnknownError;

		/// <summary>
		/// <see cref="OptionEntry{T}"/> under <see cref="DTMPondDesignCriteria.DTMPondDesignMethodEnum"/> to determine the pond design method.
		/// </summary>
		private OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum> m_topOrBottom = new OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>(DTMPondDesignCriteria.DTMPondDesignMethodEnum.OffsetInvert);

		/// <summary>
		/// To support RTTI
		/// </summary>
		protected LinEnt3dByVolumeRule()
			{
			}

		internal static LinEnt3dByVolumeRule Create()
			{
			return new LinEnt3dByVolumeRule();
			}

		/// <summary>
		/// Initializes a new instance of the <see cref="LinEnt3dByVolumeRule"/> class.
		/// </summary>
		/// <param name="civModel">Civil Model</param>
		/// <param name="referenceElement">base element  pattern for constructing profiled linear element</param>
		/// <param name="perimeterOrInvert">where the pond will start compute its volume from.</param>
		/// <param name="sideSlope">slope used to construct the pond</param>
		/// <param name="freeBoard">depth for freeboad (portion of depth between invert and the level of the freeboard </param>
		/// <param name="volumeTarget">target volume for the pond</param>
		/// <param name="factory">factory for cretae linear elements</param>
		public LinEnt3dByVolumeRule(Model.CivilModel civModel, LinearEntity3d referenceElement, OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>
																		perimeterOrInvert, SlopeEntry sideSlope, DistanceEntry freeBoard, VolumeEntry volumeTarget,
																		ILinearEntity3dFactory factory)
			:
			base(civModel)
			{
			LinEnt3dByVolumeRuleInternal(referenceElement, perimeterOrInvert, sideSlope, freeBoard, volumeTarget, factory);
			}

		/// <summary>
		/// Initializes a new instance of the <see cref="LinEnt3dByVolumeRule" /> class.
		/// </summary>
		/// <param name="civModel">Civil Model</param>
		/// <param name="referenceElement">base element  pattern for constructing profiled linear element</param>
		/// <param name="perimeterOrInvert">where the pond will start compute its volume from.</param>
		/// <param name="sideSlope">slope used to construct the pond</param>
		/// <param name="freeBoard">depth for freeboad (portion of depth between invert and the level of the freeboard </param>
		/// <param name="volumeTarget">target volume for the pond</param>
		/// <param name="factory">factory for cretae linear elements</param>
		public LinEnt3dByVolumeRule(Model.CivilModel civModel, LinearEntity2dInPlan referenceElement, OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>
																		perimeterOrInvert, SlopeEntry sideSlope,
																		DistanceEntry freeBoard, VolumeEntry volumeTarget,
																		ILinearEntity3dFactory factory)
			:
			base(civModel)
			{
			LinEnt3dByVolumeRuleInternal(referenceElement, perimeterOrInvert, sideSlope, freeBoard, volumeTarget, factory);
			}

		private void LinEnt3dByVolumeRuleInternal(LinearEntity referenceElement,
												  OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum> perimeterOrInvert, SlopeEntry sideSlope,
												  DistanceEntry freeBoard, VolumeEntry volumeTarget,
												  ILinearEntity3dFactory factory)
			{
			// The reference is mandatory because ConstructTarget takes both the boundary points
			// and the plan range from it.
			AddMandatoryReferenceEntity((uint)ReferenceTags.ReferenceElement, referenceElement);

			// The design method is held in a field, not in the entry table, so it is not looked up
			// by tag like the other values.
			m_topOrBottom = perimeterOrInvert;
			AddEntry((uint)EntryTags.SideSlope, sideSlope);
			AddEntry((uint)EntryTags.FreebandHeight, freeBoard);
			AddEntry((uint)EntryTags.TargetVolume, volumeTarget);

			// Geometry is built only after the reference and all entries are in place, because
			// construction reads all of them.
			CreateGeometry(factory, false);
			}

		/// <summary>
		/// When a rule that is a client of a LinearEntity2d receives a grip event, it typically
		/// hands off to its reference LinearEntity2d. When that LinearEntity2d is part of the rule
		/// itself (see LinearEntity2dRule, for example) this behavior doesn't work as expected. In
		/// such cases, the GetReference2dInterest method should return 
		/// <see cref="GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry"/>.
		/// </summary>
		/// <param name="entity">The entity in question.</param>
		/// <returns>Active3dGeometry.</returns>
		protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
			{
			// The rule answers Active3dGeometry for every entity, so grips act on the 3D geometry
			// it owns and not on a 2D reference.
			return Linear2dReferenceInterest.Active3dGeometry;
			}


		/// <summary>
		/// Externally sets what the rule has to do when a change is made in the model.
		/// </summary>
		public void SetEvaluationMode(EvaluationMode newMode)
			{
			m_mode = newMode;
			}

		/// <summary>
		/// A property just to meet the figure 1 requirement. This rule may not actually want to behave differently for design and construction scenarios.
		/// </summary>
		public override EvaluationMode EvaluationMode
			{
			get { return m_mode; }
			}

		/// <summary>
		/// Constructs the target (pond boundary) in 3D.
		/// </summary>
		/// <returns>the Target</returns>
		protected override LinearElement ConstructTarget()
			{
			// Old warnings are cleared first so a successful run leaves no stale status; each
			// failure path below then adds just its own.
			RemoveObjectStatus((uint)ErrorTags.TargetVolumeExceedsPondMaxVolume);
			RemoveObjectStatus((uint)ErrorTags.TargetVolumeLessThanPondBoundary);
			RemoveObjectStatus((uint)ErrorTags.UnknownError);

			//created the dtm and get the boundary (trims the surface to it)
			//then create a linear element (closed linestring 3g) from that to be the pond target.

			List<DPoint3d[]> b = DTMEntityByElementsRule.GetEntityPoints(this.ReferenceEntity, DTMFeatureType.BreakLine, true);

			// With no breakline points there is no boundary, so no target is built.
			if (b == null || b.Count == 0)
				return null;

			DPoint3d[] boundaryPointsArray = b[0];
			// Fewer than 4 points are not used for the pond boundary, so shorter inputs give no
			// target.
			if (boundaryPointsArray == null || boundaryPointsArray.GetLength(0) < 4)
				return null;

			var lineString = new ClosedLineString3d(boundaryPointsArray);

			if (lineString == null)
				return null;

			var criteria = new DTMPondDesignCriteria();
			criteria.SideSlope = SideSlope.Value;
			criteria.FreeBoard = FreeBoard.Value;
			criteria.PondDesignMethod = PondDesignMethod.Value;
			criteria.TargetVolume = TargetVolume.Value;
			criteria.SetReferencePoints(boundaryPointsArray);

			DTM dtm = null;
			m_lastResult = criteria.CreatePond(out dtm);

			var space = ReferenceEntity.GeometricSpace;

			DRange3d range = ReferenceEntity.PlanGeometry.Range;

			// The warning is placed at the centre of the plan range at elevation 0; e.g. a range
			// of X 10 to 30 and Y 0 to 40 gives (20, 20, 0).
			var pointStart = new DPoint3d(range.Low.X + (range.High.X - range.Low.X) / 2.0, range.Low.Y + (range.High.Y - range.Low.Y) / 2.0, 0);


			if (m_lastResult == DTMPondDesignCriteria.DTMPondResult.TargetVolumeExceedsPondMaxVolume)
				{
				var status = AddGeometricObjectStatus("DTM",
									ObjectStatusCategory.ObjectStatusCategoryType.Warning,
									(uint)ErrorTags.TargetVolumeExceedsPondMaxVolume,
									"LinEnt3dByVolumeRule",
									StringLocalizer.Instance.GetLocalizedString("TargetVolumeExceedsPondMaximumVolume"),
									StringLocalizer.Instance.GetLocalizedString("TargetVolumeExceedsPondMaximumVolumeDescr"),
									pointStart,
									space);
				// The warning is marked clearable so the next evaluation can remove it with
				// RemoveObjectStatus.
				status.IsClearable = true;

				return null;
				}

			if (m_lastResult == DTMPondDesignCriteria.DTMPondResult.TargetVolumeLessThanPondBoundary)
				{
				var status = AddGeometricObjectStatus("DTM",
										ObjectStatusCategory.ObjectStatusCategoryType.Warning,
										(uint)ErrorTags.TargetVolumeLessThanPondBoundary,
										"LinEnt3dByVolumeRule",
										StringLocalizer.Instance.GetLocalizedString("TargetVolumeLessThanPondBoundary"),
										StringLocalizer.Instance.GetLocalizedString("TargetVolumeLessThanPondBoundaryDescr"),
										 pointStart,
										space);
				status.IsClearable = true;
				return null;
				}

			// A missing DTM is treated like UnknownError, even if the reported result looked fine,
			// because the steps below need the surface.
			if (m_lastResult == DTMPondDesignCriteria.DTMPondResult.UnknownError || dtm == null)
				{
				var status = AddGeometricObjectStatus("DTM",
										ObjectStatusCategory.ObjectStatusCategoryType.Warning,
										(uint)ErrorTags.UnknownError,
										"LinEnt3dByVolumeRule",
										StringLocalizer.Instance.GetLocalizedString("UnknownErrorCalculatingVolume"),
										StringLocalizer.Instance.GetLocalizedString("UnknownErrorCalculatingVolumeDescr"),
										 pointStart,
										space);
				status.IsClearable = true;
				return null;
				}

			ClosedLineString3d le = null;
			// Perimeter takes the DTM's outer boundary as the target; any other method uses the
			// invert features.
			if (PondDesignMethod.Value == DTMPondDesignCriteria.DTMPondDesignMethodEnum.Perimeter)
				{
				le = new ClosedLineString3d(dtm.GetBoundary());
				}
			else  //inverted
				{
				LinearFeaturesBrowsingCriteria criteriaBrowseFeatures = new LinearFeaturesBrowsingCriteria();
				LinearFeaturesBrowsingDelegate dlg = new LinearFeaturesBrowsingDelegate(InvertDelegateHandler);
				var invertPoints = new List<DPoint3d>();
				dtm.BrowseLinearFeatures
					(
					criteriaBrowseFeatures,
					(DTMFeatureType)220,
					dlg,
					invertPoints
					);
				// Invert points from all matching features go into one list; fewer than 4 are not
				// treated as a closed invert.
				if (invertPoints.Count > 3)
					{
					le = new ClosedLineString3d(invertPoints.ToArray());
					// An invert that crosses the boundary in plan is thrown away and handled as an
					// unknown error below.
					if (lineString.Intersect(le.PlanDefinition).Count > 0) // The invert must not intersect the pond boundary
						{
						le = null;
						}
					}
				}
			if (le != null)
				{
				return le;
				}
			else
				{
				// LastResult is set to UnknownError so callers do not see a success result when no
				// target was made.
				m_lastResult = DTMPondDesignCriteria.DTMPondResult.UnknownError;
				var status = AddGeometricObjectStatus("DTM",
										  ObjectStatusCategory.ObjectStatusCategoryType.Warning,
										  (uint)ErrorTags.UnknownError,
										  "LinEnt3dByVolumeRule",
										  StringLocalizer.Instance.GetLocalizedString("UnknownErrorCalculatingVolume"),
										 StringLocalizer.Instance.GetLocalizedString("UnknownErrorCalculatingVolumeDescr"),
										  pointStart,
										  space);
				status.IsClearable = true;
				return null;
				}
			}

		private static bool InvertDelegateHandler(DTMFeatureInfo info, object invertPoints)
			{
			(invertPoints as List<DPoint3d>).AddRange(info.Points);
			// Returning true keeps the browse going, so points from every feature are added.
			return true;
			}

		/// <summary>
		/// Tells the last result of the pond DTM creation operation.
		/// </summary>
		/// <value>The last result.</value>
		public DTMPondDesignCriteria.DTMPondResult LastResult
			{
			get
				{
				return m_lastResult;
				}
			}

		/// <summary>
		/// Returns the reference entity, (typically LinearEntity3d)
		/// </summary>
		/// <value>The reference entity.</value>
		public LinearEntity ReferenceEntity
			{
			// This is cast to LinearEntity because the reference may be a plan entity or a 3D
			// entity.
			get { return GetReferenceEntity<LinearEntity>((uint)ReferenceTags.ReferenceElement); }
			}
		/// <summary>
		/// Gets or sets the pond design method.
		/// </summary>
		/// <value>The design method.</value>
		public OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum> PondDesignMethod
			{
			get { return m_topOrBottom; }
			internal set { m_topOrBottom = value; }
			}

		/// <summary>
		/// Returns the side slope entry.
		/// </summary>
		/// <value>The side slope.</value>
		public SlopeEntry SideSlope
			{
			get { return (SlopeEntry)GetEntry((uint)EntryTags.SideSlope); }
			}
		/// <summary>
		/// Returns the free board entry.
		/// </summary>
		/// <value>The free board.</value>
		public DistanceEntry FreeBoard
			{
			get { return (DistanceEntry)GetEntry((uint)EntryTags.FreebandHeight); }
			}
		/// <summary>
		/// Returns the  target volume
		/// </summary>
		/// <value>The target volume.</value>
		public VolumeEntry TargetVolume
			{
			get { return (VolumeEntry)GetEntry((uint)EntryTags.TargetVolume); }
			}


		/// <include file='doc.xml' path='doc/member[@name="CheckIntegrity"]/*' />
		protected override void CheckIntegrity(ModelIntegrityReport report)
			{
			// MUST call base implementation FIRST!
			base.CheckIntegrity(report);

			if (SideSlope == null)
				{
				report.AddLog(true, this, " : Missing SideSlope.");
				}
			if (FreeBoard == null)
				{
				report.AddLog(true, this, " : Missing FreeBoard.");
				}

			if (TargetVolume == null)
				{
				report.AddLog(true, this, " : Missing TargetVolume.");
				}
			}
		}
	}
