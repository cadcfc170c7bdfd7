/*
 * Fits a horizontal alignment to reference linear geometry and checks that each fitting mode has
 * the inputs it needs. Each constructor stores its references and entries under the numeric tags
 * of the two private enums, sets the BestFit option that selects the mode, and calls
 * CreateGeometry. ConstructTarget later reads the same tagged entries back through the properties
 * and sends points to one of three regression calls on Manager.Instance. The spiral and symmetry
 * switches and the mode itself are plain fields rather than tagged entries. CheckIntegrity checks
 * for the same inputs that ConstructTarget uses in each mode.
 */
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

namespace Bentley.RalmeNo.GeometryModel
{
    public class BestFitHorizontalRule : BaseLinElemHorizontalRule
    {
        /// <summary>
        /// Each tag value is converted to uint and used as a key for the base's reference lookups.
        /// Each property getter reads with the tag it was stored under, so changing a value here
        /// changes what the getters find.
        /// </summary>
        private enum ReferenceTag
        {
            ReferencedCenter = 5,
            ReferencedLeft = 6,
            ReferencedRight = 7,
        }

        /// <summary>
        /// These are the keys for the tagged entries. The single-element constructor stores only
        /// Envelope, so RadiusRounding, SpiralLengthRounding and FlatteningRadius are read under
        /// tags that constructor never filled.
        /// </summary>
        private enum RuleEntryTag
        {
            Envelope = 10,
            RadiusRounding = 11,
            SpiralLengthRounding = 12,
            FlatteningRadius = 13,
        }

        /// <summary>
        /// The defaults are spirals off, symmetric spirals forced and multi-element fitting. The
        /// parameterless constructor keeps them, and the two multi-element constructors replace the
        /// first two with the caller's entries.
        /// </summary>
        private BoolEntry m_includeSpirals = new BoolEntry(false);
        private BoolEntry m_forceSymmetricalSpirals = new BoolEntry(true);
        private OptionEntry<BestFitHorizontalOption> m_bestFit = new OptionEntry<BestFitHorizontalOption>(BestFitHorizontalOption.MultiElementBestFit);

        /// <summary>
        /// Builds a rule with only the field defaults: no references, no tagged entries and no
        /// CreateGeometry call.
        /// </summary>
        protected internal BestFitHorizontalRule()
        {
        }

        /// <summary>
        /// Single-element mode takes one centerline reference and an envelope. CreateGeometry is
        /// called only after the reference, the entry and the mode are set.
        /// </summary>
        public BestFitHorizontalRule(CivilModel civilModel, LinearEntity referenceCenter, DistanceEntry envelope, ILinearEntity2dFactory factory)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedCenter, referenceCenter);
            AddEntry((uint)RuleEntryTag.Envelope, envelope);
            BestFit.Value = BestFitHorizontalOption.SingleElementBestFit;
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Multi-element mode from a centerline stores the envelope and the three rounding and
        /// flattening entries under tags. It keeps the two switch entries as fields, then calls
        /// CreateGeometry.
        /// </summary>
        public BestFitHorizontalRule(CivilModel civilModel, LinearEntity referenceCenter, DistanceEntry envelope, BoolEntry includeSpirals, BoolEntry forceSymmetricalSpirals, DistanceEntry radiusRounding, DistanceEntry spiralLengthRounding, RadiusEntry flatteningRadius, ILinearEntity2dFactory factory)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedCenter, referenceCenter);
            AddEntry((uint)RuleEntryTag.Envelope, envelope);
            m_includeSpirals = includeSpirals;
            m_forceSymmetricalSpirals = forceSymmetricalSpirals;
            AddEntry((uint)RuleEntryTag.RadiusRounding, radiusRounding);
            AddEntry((uint)RuleEntryTag.SpiralLengthRounding, spiralLengthRounding);
            AddEntry((uint)RuleEntryTag.FlatteningRadius, flatteningRadius);
            BestFit.Value = BestFitHorizontalOption.MultiElementBestFit;
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Edge mode takes left and right references instead of a centerline, and the
        /// includeTransitions argument becomes the IncludeSpirals switch. No centerline is stored
        /// under its tag, so ReferenceCenter reads an unfilled tag on rules built here.
        /// </summary>
        public BestFitHorizontalRule(CivilModel civilModel, LinearEntity referenceLeft, LinearEntity referenceRight, DistanceEntry envelope, BoolEntry includeTransitions, BoolEntry forceSymmetricalSpirals, DistanceEntry radiusRounding, DistanceEntry spiralLengthRounding, RadiusEntry flatteningRadius, ILinearEntity2dFactory factory)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLeft, referenceLeft);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedRight, referenceRight);
            AddEntry((uint)RuleEntryTag.Envelope, envelope);
            m_includeSpirals = includeTransitions;
            m_forceSymmetricalSpirals = forceSymmetricalSpirals;
            AddEntry((uint)RuleEntryTag.RadiusRounding, radiusRounding);
            AddEntry((uint)RuleEntryTag.SpiralLengthRounding, spiralLengthRounding);
            AddEntry((uint)RuleEntryTag.FlatteningRadius, flatteningRadius);
            BestFit.Value = BestFitHorizontalOption.BestFitByEdges;
            CreateGeometry(factory, false);
        }

        public LinearEntity ReferenceCenter
        {
            get
            {
                return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedCenter);
            }
        }

        public LinearEntity ReferenceLeft
        {
            get
            {
                return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedLeft);
            }
        }

        public LinearEntity ReferenceRight
        {
            get
            {
                return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedRight);
            }
        }

        public OptionEntry<BestFitHorizontalOption> BestFit
        {
            get { return m_bestFit; }
            set { m_bestFit = value; }
        }

        public DistanceEntry Envelope
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)RuleEntryTag.Envelope);
            }
        }

        public BoolEntry IncludeSpirals
        {
            get { return m_includeSpirals; }
            set { m_includeSpirals = value; }
        }

        public BoolEntry ForceSymmetricalSpirals
        {
            get { return m_forceSymmetricalSpirals; }
            set { m_forceSymmetricalSpirals = value; }
        }

        public DistanceEntry RadiusRounding
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)RuleEntryTag.RadiusRounding);
            }
        }

        public DistanceEntry SpiralLengthRounding
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)RuleEntryTag.SpiralLengthRounding);
            }
        }

        public RadiusEntry FlatteningRadius
        {
            get
            {
                return (RadiusEntry)GetEntry((uint)RuleEntryTag.FlatteningRadius);
            }
        }

        /// <summary>
        /// Chooses the regression by BestFit.Value and returns its element. It returns null when
        /// the option matches no branch, when the regression yields null, or when the result has
        /// zero length.
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            LinearElement target = null;

            // Single-element fitting uses only the centerline's line-string vertices, each with
            // weight 1 and offset 0. It always passes NoSpiral, so the spiral and rounding entries
            // play no part here.
            if (BestFit.Value == BestFitHorizontalOption.SingleElementBestFit)
            {

                double envelope = Envelope.Value;
                LinearPointCollection lpc = ReferenceCenter.PlanGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance);
                List<Bentley.RalmeNo.LinearGeometry.Regression.Point> pts = new List<Bentley.RalmeNo.LinearGeometry.Regression.Point>();
                foreach (DPoint3d d in lpc.GetVertices())
                {
                    pts.Add(new Bentley.RalmeNo.LinearGeometry.Regression.Point
                    {
                        Point = d,
                        Weight = 1.0,
                        Offset = 0.0
                    });
                }
                target = Bentley.RalmeNo.LinearGeometry.Regression.Manager.Instance.ComputeSingleElementHorizontalRegression(pts.ToArray(), envelope, SingleElementHorizontalFlags.NoSpiral);
            }
            else if ((BestFit.Value == BestFitHorizontalOption.MultiElementBestFit || BestFit.Value == BestFitHorizontalOption.BestFitByEdges))
            {
                double envelope = Envelope.Value;
                double radiusRounding = RadiusRounding.Value;
                double spiralLengthRounding = SpiralLengthRounding.Value;
                double flatteningRadius = FlatteningRadius.Value;

                // Fixed-curve regression is always requested, and each further flag is added only
                // when its switch or value asks for it. Example: spirals on, symmetry not forced,
                // radius rounding 0.5 and the other two values 0 give DoFixedCurveRegression |
                // DoSpiral | DoNotForceSymmetric | DoRadiusRounding.
                HorizontalFlags flags = HorizontalFlags.DoFixedCurveRegression;
                if (m_includeSpirals.Value)
                {
                    flags |= HorizontalFlags.DoSpiral;
                }
                // A false ForceSymmetricalSpirals adds DoNotForceSymmetric.
                if (!m_forceSymmetricalSpirals.Value)
                {
                    flags |= HorizontalFlags.DoNotForceSymmetric;
                }
                // A value of zero or below leaves its flag off. The raw value is still passed to
                // the regression call either way.
                if (radiusRounding > 0)
                {
                    flags |= HorizontalFlags.DoRadiusRounding;
                }
                if (spiralLengthRounding > 0)
                {
                    flags |= HorizontalFlags.DoSpiralRounding;
                }
                if (flatteningRadius > 0)
                {
                    flags |= HorizontalFlags.DoFlattening;
                }

                // Edge fitting runs only when both edge references exist. If either is missing,
                // the code falls through to the centerline branch below, even in edge mode.
                if (BestFit.Value == BestFitHorizontalOption.BestFitByEdges && ReferenceLeft != null && ReferenceRight != null)
                {
                    DPoint3d[] leftPoints = null;
                    // A line string gives its vertices directly, while other plan geometry is
                    // first stroked with the default linear and curve stroking values. The right
                    // edge below follows the same rule.
                    if (BestFitHelpers.IsLineString(ReferenceLeft.PlanGeometry))
                    {
                        leftPoints = ReferenceLeft.PlanGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance).GetVertices();
                    }
                    else
                    {
                        leftPoints = (BestFitHelpers.GetLinearPointCollection(ReferenceLeft.PlanGeometry, Helpers.DefaultLinearStroking, Helpers.DefaultCurveStroking).GetVertices());
                    }

                    DPoint3d[] rightPoints = null;
                    if (BestFitHelpers.IsLineString(ReferenceRight.PlanGeometry))
                    {
                        rightPoints = ReferenceRight.PlanGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance).GetVertices();
                    }
                    else
                    {
                        rightPoints = (BestFitHelpers.GetLinearPointCollection(ReferenceRight.PlanGeometry, Helpers.DefaultLinearStroking, Helpers.DefaultCurveStroking).GetVertices());
                    }

                    target = Manager.Instance.ComputeHorizontalRegressionFromEdges(leftPoints, rightPoints, envelope, radiusRounding, spiralLengthRounding, flatteningRadius, flags);
                }
                else
                {
                    LinearPointCollection pointCollection = null;
                    // A 3D centerline whose base geometry is not profiled is stroked by chord from
                    // that base geometry. For anything else, pointCollection stays null here and
                    // the plan-geometry route below runs.
                    LinearEntity3d l3d = ReferenceCenter as LinearEntity3d;
                    if (l3d != null)
                    {
                        LinearElement baseGeometry = l3d.BaseGeometry;
                        if (baseGeometry != null && baseGeometry.GetAsProfiledElement() == null)
                        {
                            pointCollection = baseGeometry.StrokeByChord(Helpers.DefaultPointToPointTolerance);
                        }
                    }
                    // profile element just default to normal logic
                    if (pointCollection == null)
                    {
                        if (BestFitHelpers.IsLineString(ReferenceCenter.PlanGeometry))
                        {
                            pointCollection = ReferenceCenter.PlanGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance);
                        }
                        else
                        {
                            pointCollection = (BestFitHelpers.GetLinearPointCollection(ReferenceCenter.PlanGeometry, Helpers.DefaultLinearStroking, Helpers.DefaultCurveStroking));
                        }
                    }

                    // Z is set to 0 for every point, so the horizontal regression sees plan
                    // positions only, whatever elevation the 3D stroking carried.
                    List<DPoint3d> pts = new List<DPoint3d>();
                    foreach (LinearPoint pt in pointCollection)
                    {
                        pts.Add(new DPoint3d(pt.Coordinates.X, pt.Coordinates.Y, 0.0));
                    }
                    target = Manager.Instance.ComputeHorizontalRegression(pts.ToArray(), envelope, radiusRounding, spiralLengthRounding, flatteningRadius, flags);
                }
            }

            // When target is null, the null-conditional gives null, the test is false, and null is
            // returned anyway. Only a non-null element of zero length is turned into null here.
            if (target?.Length == 0.0)
            {
                return null;
            }
            return target;
        }

        /// <summary>
        /// Logs one entry for each missing input of the current mode. Edge mode skips
        /// ReferenceCenter, and single-element mode checks only the centerline and the envelope. An
        /// option outside the three cases logs nothing.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            switch (BestFit.Value)
            {
                case BestFitHorizontalOption.BestFitByEdges:
                    {
                        if (ReferenceLeft == null)
                        {
                            report.AddLog(true, this, " : Missing ReferenceLeft.");
                        }
                        if (ReferenceRight == null)
                        {
                            report.AddLog(true, this, " : Missing ReferenceRight.");
                        }
                        if (Envelope == null)
                        {
                            report.AddLog(true, this, " : Missing Envelope.");
                        }
                        if (RadiusRounding == null)
                        {
                            report.AddLog(true, this, " : Missing RadiusRounding.");
                        }
                        if (SpiralLengthRounding == null)
                        {
                            report.AddLog(true, this, " : Missing SpiralLengthRounding.");
                        }
                        if (FlatteningRadius == null)
                        {
                            report.AddLog(true, this, " : Missing FlatteningRadius.");
                        }
                        break;
                    }
                case BestFitHorizontalOption.MultiElementBestFit:
                    {
                        if (ReferenceCenter == null)
                        {
                            report.AddLog(true, this, " : Missing ReferenceCenter.");
                        }
                        if (Envelope == null)
                        {
                            report.AddLog(true, this, " : Missing Envelope.");
                        }
                        if (RadiusRounding == null)
                        {
                            report.AddLog(true, this, " : Missing RadiusRounding.");
                        }
                        if (SpiralLengthRounding == null)
                        {
                            report.AddLog(true, this, " : Missing SpiralLengthRounding.");
                        }
                        if (FlatteningRadius == null)
                        {
                            report.AddLog(true, this, " : Missing FlatteningRadius.");
                        }
                        break;
                    }
                case BestFitHorizontalOption.SingleElementBestFit:
                    {
                        if (ReferenceCenter == null)
                        {
                            report.AddLog(true, this, " : Missing ReferenceCenter.");
                        }
                        if (Envelope == null)
                        {
                            report.AddLog(true, this, " : Missing Envelope.");
                        }
                        break;
                    }
            }
        }
    }
}
