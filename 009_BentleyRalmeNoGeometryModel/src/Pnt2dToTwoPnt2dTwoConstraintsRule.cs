/*
 * Computes a 2D point where two construction elements intersect, each built from one reference
 * point, one ordinate entry and one origin rotation. ConstructTarget builds both elements through
 * GetContructionElement and intersects them. It reduces the intersections to one point with
 * CrossProductFromIntersection and writes any defined result into the SolutionPoint entry. The
 * solution point seeds InitializeCrossProductValue in the constructor and then holds each later
 * result. IsReferencedEntityConstant reports the solution point's element as constant.
 */
using System;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    public class Pnt2dToTwoPnt2dTwoConstraintsRule : BaseTwoConstraintsRule, ISnapMode
    {
        /// <summary>
        /// Created on first read of Log and named after the runtime type.
        /// </summary>
        private Bentley.Logging.ILogger m_logger;

        /// <summary>
        /// Defaults to None, which GetContructionElement does not handle, so the first element
        /// stays null until a supported type is set.
        /// </summary>
        private OptionEntry<OrdinateType> m_entryType1 = new OptionEntry<OrdinateType>(OrdinateType.None);

        /// <summary>
        /// Same default and effect as m_entryType1, for the second element.
        /// </summary>
        private OptionEntry<OrdinateType> m_entryType2 = new OptionEntry<OrdinateType>(OrdinateType.None);

        /// <summary>
        /// Stored and exposed through PositionTypeOption; ISnapMode.SnapMode does not read it.
        /// </summary>
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);

        #region ReferenceTag

        private enum ReferenceTag
        {
            ReferencedPointOne,
            ReferencedPointTwo
        }

        #endregion ReferenceTag

        #region EntryTags

        /// <summary>
        /// Cast to uint as keys for AddEntry and GetEntry; the solution point is stored as an entry
        /// next to the inputs.
        /// </summary>
        private enum EntryTags
        {
            Entry1,
            Entry2,
            OriginRotation1,
            OriginRotation2,
            SolutionPoint
        }

        #endregion EntryTags

        /// <summary>
        /// Leaves the rule with no references or entries; used by Create.
        /// </summary>
        protected Pnt2dToTwoPnt2dTwoConstraintsRule()
        {
        }

        /// <summary>
        /// Create model object.
        /// </summary>
        /// <returns>Model object.</returns>
        internal static Pnt2dToTwoPnt2dTwoConstraintsRule Create()
        {
            return new Pnt2dToTwoPnt2dTwoConstraintsRule();
        }

        /// <summary>
        /// Registers two mandatory reference points and five entries, stores the option entries,
        /// then computes the first target.
        /// </summary>
        public Pnt2dToTwoPnt2dTwoConstraintsRule(
            CivilModel civilModel,
            /*ReferenceTag.ReferencedPointOne*/PointEntity2d referencePointOne,
            /*ReferenceTag.ReferencedPointTwo*/PointEntity2d referencePointTwo,
            /*EntryTags.Entry1*/BaseDoubleEntry entry1, OptionEntry<OrdinateType> entryType1,
            /*EntryTags.OriginRotation1*/AngleEntry originRotation1,
            /*EntryTags.Entry2*/BaseDoubleEntry entry2, OptionEntry<OrdinateType> entryType2,
            /*EntryTags.OriginRotation2*/AngleEntry originRotation2,
            OptionEntry<SnapPositionType> positionType,
            /*EntryTags.SolutionPoint*/PointEntry solutionPoint,
            PointEntity2d targetPoint,
            bool holdTarget
            )
            : base(civilModel, targetPoint, holdTarget)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPointOne, referencePointOne);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPointTwo, referencePointTwo);
            AddEntry((uint)EntryTags.Entry1, entry1);
            AddEntry((uint)EntryTags.OriginRotation1, originRotation1);
            AddEntry((uint)EntryTags.Entry2, entry2);
            AddEntry((uint)EntryTags.OriginRotation2, originRotation2);
            AddEntry((uint)EntryTags.SolutionPoint, solutionPoint);
            m_entryType1 = entryType1;
            m_entryType2 = entryType2;
            m_positionType = positionType;

            // Seeds the state read by CrossProductFromIntersection from the solution point's
            // coordinates, before geometry is first computed.
            InitializeCrossProductValue(solutionPoint.PointElement.Coordinates, false);
            UpdateGeometry();
        }

        public PointEntity2d ReferencePointOne
        {
            get
            {
                return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPointOne);
            }
        }

        public PointEntity2d ReferencePointTwo
        {
            get
            {
                return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPointTwo);
            }
        }

        public OptionEntry<SnapPositionType> PositionTypeOption
        {
            get { return m_positionType; }
            set { m_positionType = value; }
        }

        public BaseDoubleEntry Entry1
        {
            get
            {
                return GetEntry((uint)EntryTags.Entry1) as BaseDoubleEntry;
            }
        }

        public OptionEntry<OrdinateType> EntryType1
        {
            get { return m_entryType1; }
            set { m_entryType1 = value; }
        }

        public AngleEntry OriginRotation1
        {
            get
            {
                return GetEntry((uint)EntryTags.OriginRotation1) as AngleEntry;
            }
        }

        public BaseDoubleEntry Entry2
        {
            get
            {
                return GetEntry((uint)EntryTags.Entry2) as BaseDoubleEntry;
            }
        }

        public OptionEntry<OrdinateType> EntryType2
        {
            get { return m_entryType2; }
            set { m_entryType2 = value; }
        }

        public AngleEntry OriginRotation2
        {
            get
            {
                return GetEntry((uint)EntryTags.OriginRotation2) as AngleEntry;
            }
        }

        /// <summary>
        /// Private entry that ConstructTarget overwrites with each defined result.
        /// </summary>
        private PointEntry SolutionPoint
        {
            get
            {
                return GetEntry((uint)EntryTags.SolutionPoint) as PointEntry;
            }
        }

        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                }
                return m_logger;
            }
        }

        // Return the construction element 1
        protected override LinearElement ConstructionElementOne()
        {
            // First element: ReferencePointOne with Entry1, EntryType1 and OriginRotation1.
            return GetContructionElement(ReferencePointOne, Entry1, EntryType1, OriginRotation1);
        }

        // Return the construction element 2
        protected override LinearElement ConstructionElementTwo()
        {
            // Second element: ReferencePointTwo with Entry2, EntryType2 and OriginRotation2.
            return GetContructionElement(ReferencePointTwo, Entry2, EntryType2, OriginRotation2);
        }

        /// <summary>
        /// The solution point's element, which ConstructTarget writes, is reported constant; every
        /// other entity is left to the base rule.
        /// </summary>
        public override bool IsReferencedEntityConstant(Entity entity)
        {
            if (entity == SolutionPoint.PointElement)
                return true;

            return base.IsReferencedEntityConstant(entity);
        }

        /// <summary>
        /// If either element is null, or the intersection gives an undefined point, SolutionPoint
        /// keeps its last value and the undefined point is returned.
        /// </summary>
        protected override DPoint3d ConstructTarget()
        {
            // Compared against the result so that only defined points are written to
            // SolutionPoint.
            DPoint3d undefinedPt = Helper.UndefinedPoint;
            DPoint3d newTarget = undefinedPt;

            // Construction element 1 from the first reference point
            LinearElement lin1 = ConstructionElementOne();

            // Construction element 2 from the second reference point
            LinearElement lin2 = ConstructionElementTwo();

            // Return a point if both construction elements are non null
            if (lin1 != null && lin2 != null)
            {
                // Intersect construction elements to find the intersection point
                LinearIntersectionCollection interCollection = lin1.Intersect(lin2);

                // Keep the intersection look like the previous
                newTarget = CrossProductFromIntersection(interCollection);
            }

            // Update SolutionPoint value
            if (!newTarget.Equals(undefinedPt))
                SolutionPoint.PointElement.Coordinates = newTarget;

            // Return new point
            return newTarget;
        }

        /// <summary>
        /// Only Distance, Direction, dX and dY are handled, all measured from the reference point;
        /// dX and dY also use the origin rotation. Any other type, including the default None,
        /// returns null.
        /// </summary>
        private LinearElement GetContructionElement(PointEntity2d referencePoint,
                                                    BaseDoubleEntry entry,
                                                    OptionEntry<OrdinateType> entryType, AngleEntry originRotation)
        {
            LinearElement constructionElement = null;

            switch (entryType.Value)
            {
                case OrdinateType.Distance:
                    constructionElement = ConstraintElementConstructor.Distance(referencePoint.Coordinates, entry.Value);
                    break;
                case OrdinateType.Direction:
                    constructionElement = ConstraintElementConstructor.Direction(referencePoint.Coordinates, entry.Value);
                    break;
                case OrdinateType.dX:
                    constructionElement = ConstraintElementConstructor.dX(referencePoint.Coordinates, entry.Value, originRotation.Value);
                    break;
                case OrdinateType.dY:
                    constructionElement = ConstraintElementConstructor.dY(referencePoint.Coordinates, entry.Value, originRotation.Value);
                    break;
            }

            return constructionElement;
        }

        #region ISnapMode Members

        /// <summary>
        /// Always CivilAccudraw, whatever m_positionType holds.
        /// </summary>
        SnapPositionType ISnapMode.SnapMode
        {
            get { return SnapPositionType.CivilAccudraw; }
        }

        /// <summary>
        /// Gives the snap the first reference point.
        /// </summary>
        GeometricEntity ISnapMode.Reference1
        {
            get { return ReferencePointOne; }
        }

        /// <summary>
        /// Gives the snap the second reference point.
        /// </summary>
        GeometricEntity ISnapMode.Reference2
        {
            get { return ReferencePointTwo; }
        }

        #endregion ISnapMode Members

        #region Verify and repair model

        /// <summary>
        /// Logs each missing reference point, entry and rotation after the base checks;
        /// SolutionPoint is not checked here.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (ReferencePointOne == null)
            {
                report.AddLog(true, this, " : Missing ReferencePointOne.");
            }
            if (ReferencePointTwo == null)
            {
                report.AddLog(true, this, " : Missing ReferencePointTwo.");
            }
            if (Entry1 == null)
            {
                report.AddLog(true, this, " : Missing Entry1.");
            }
            if (OriginRotation1 == null)
            {
                report.AddLog(true, this, " : Missing OriginRotation1.");
            }
            if (Entry2 == null)
            {
                report.AddLog(true, this, " : Missing Entry2.");
            }
            if (OriginRotation2 == null)
            {
                report.AddLog(true, this, " : Missing OriginRotation2.");
            }
        }

        #endregion Verify and repair model
    }
}
