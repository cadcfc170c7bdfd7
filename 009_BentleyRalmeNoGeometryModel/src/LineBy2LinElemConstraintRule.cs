/*
 * Defines a line rule driven by two linear elements. Each element has an offset and an angle, and
 * a constrained point near each element picks among solutions. The constructor registers both
 * constrained points and the four value entries under numeric tags, then builds the targets.
 * ConstructLine reads the elements back through the constrained points' BaseElement, reduces
 * complex elements with Helpers.SingleArcInComplex, and calls Line.CreateTangentToTwoElements.
 * Reverse swaps the points and the paired entries and rebuilds. CheckIntegrity reports each
 * missing reference, entry or value.
 */
using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule for a line constrained by two linear elements
    /// </summary>
    public class LineBy2LinElemConstraintRule : LineRule
    {

        /// <summary>
        /// Entry tag
        /// </summary>
        public enum EntryTag
        {
            /// <summary>
            /// These values are the keys passed to AddEntry and GetEntry. Each typed property reads
            /// its entry by its tag, so a tag must stay paired with its entry type.
            /// </summary>
            OffsetToFirst=1,
            AngleToFirst=2,
            OffsetToSecond=3,
            AngleToSecond=4
        };

        /// <summary>
        /// Target tag
        /// </summary>
        private enum TargetTag
        {
            /// <summary>
            /// Keys for the two constrained points. StartPoint reads 12 and EndPoint reads 13, and
            /// Reverse swaps them.
            /// </summary>
            ConstrainedPoint1 = 12,
            ConstrainedPoint2 = 13
        };

        /// <summary>
        /// Default constructor
        /// </summary>
        protected LineBy2LinElemConstraintRule()
            : base()
        {
        }

        /// <summary>
        /// Uses the parameterless constructor, which adds no entries or constrained points.
        /// </summary>
        internal static LineBy2LinElemConstraintRule Create()
        {
            return new LineBy2LinElemConstraintRule();
        }


        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="element1"></param>
        /// <param name="element2"></param>
        /// <param name="offsetToFirst"></param>
        /// <param name="angleToFirst"></param>
        /// <param name="offsetToSecond"></param>
        /// <param name="angleToSecond"></param>
        public LineBy2LinElemConstraintRule(CivilModel civilModel, LinearEntity2d element1, DPoint3d nearestPoint1, LinearEntity2d element2,DPoint3d nearestPoint2,
                                            SignedDistanceEntry offsetToFirst, AngleEntry angleToFirst, SignedDistanceEntry offsetToSecond, AngleEntry angleToSecond, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            :
            base(civilModel)
        {
            // The first constrained point also becomes the target origin. The second one's return
            // value is discarded, and EndPoint later finds it through GetContrainedPoint with tag
            // 13.
            SetTargetOriginPoint(constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((ushort)TargetTag.ConstrainedPoint1,this,element1,nearestPoint1,true));
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((ushort)TargetTag.ConstrainedPoint2, this, element2, nearestPoint2,true);
            AddEntry((ushort)EntryTag.OffsetToFirst, offsetToFirst);
            AddEntry((ushort)EntryTag.AngleToFirst, angleToFirst);
            AddEntry((ushort)EntryTag.OffsetToSecond, offsetToSecond);
            AddEntry((ushort)EntryTag.AngleToSecond, angleToSecond);

            // Called after all four entries are added.
            ConstructTargets();

        }

        /// <summary>
        /// Gets to element1reference
        /// </summary>
        public LinearEntity2d LinearElement1Reference
        {
            get
            {
                // The first element is the base element of the start constrained point. The result
                // is null when that point is absent.
                if(StartPoint!=null)
                return StartPoint.BaseElement;
                return null;
            }
        }

        /// <summary>
        /// Gets to element2reference
        /// </summary>
        public LinearEntity2d LinearElement2Reference
        {
            get
            {
                // The second element comes from the end constrained point, mirroring
                // LinearElement1Reference.
                if (EndPoint != null)
                    return EndPoint.BaseElement;
                return null;
            }
        }

        /// <summary>
        /// Gets offsettofirstvalue
        /// </summary>
        public double OffsetToFirstValue
        {
            get
            {
                return OffsetToFirst.Value;
            }
        }

        /// <summary>
        /// Gets offsettofirst
        /// </summary>
        public SignedDistanceEntry OffsetToFirst
        {
            get
            {
                // The explicit cast throws InvalidCastException if the entry stored under this tag
                // has another type. A null entry stays null.
                return (SignedDistanceEntry)GetEntry((ushort)EntryTag.OffsetToFirst);
            }
        }

        /// <summary>
        /// Gets angletofirstvalue
        /// </summary>
        public double AngleToFirstValue
        {
            get
            {
                return AngleToFirst.Value;
            }
        }

        /// <summary>
        /// Gets angletofirst
        /// </summary>
        public AngleEntry AngleToFirst
        {
            get
            {
                return (AngleEntry)GetEntry((ushort)EntryTag.AngleToFirst);
            }
        }

        /// <summary>
        /// Gets offsettosecondvalue
        /// </summary>
        public double OffsetToSecondValue
        {
            get
            {
                return OffsetToSecond.Value;
            }
        }

        /// <summary>
        /// Gets offsettosecond
        /// </summary>
        public SignedDistanceEntry OffsetToSecond
        {
            get
            {
                return (SignedDistanceEntry)GetEntry((ushort)EntryTag.OffsetToSecond);
            }
        }

        /// <summary>
        /// Gets endpoint
        /// </summary>
        public ConstrainedPointEntity2d EndPoint
        {
            get
            {
                 return GetContrainedPoint((ushort)TargetTag.ConstrainedPoint2);
            }
        }

        /// <summary>
        /// Gets startpoint
        /// </summary>
        public ConstrainedPointEntity2d StartPoint
        {
            get
            {
                return GetContrainedPoint((ushort)TargetTag.ConstrainedPoint1);
            }
        }

        /// <summary>
        /// Gets angletosecondvalue
        /// </summary>
        public double AngleToSecondValue
        {
            get
            {
                return AngleToSecond.Value;
            }
        }

        /// <summary>
        /// Gets angletosecond
        /// </summary>
        public AngleEntry AngleToSecond
        {
            get
            {
                return (AngleEntry)GetEntry((ushort)EntryTag.AngleToSecond);
            }
        }

        /// <summary>
        /// Static, so one logger is shared by every instance. It is created on first access and
        /// named after the runtime type of the instance that asks first.
        /// </summary>
        static private Bentley.Logging.ILogger m_logger;

        /// <summary>
        /// Gets log
        /// </summary>
        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }

        }

        /// <summary>
        /// Start at (0,0). ConstructLine overwrites them from the constrained points when present,
        /// and otherwise keeps the last values it read.
        /// </summary>
        private DPoint3d m_nearestPoint1=new DPoint3d(0,0);
        private DPoint3d m_nearestPoint2=new DPoint3d(0,0);


        /// <summary>
        /// Method to construct the line
        /// </summary>
        /// <returns></returns>
        protected override Line ConstructLine()
        {
            // A missing reference throws. An element that is present but not Valid instead makes
            // the method return null, so no line is built.
            if (LinearElement1Reference == null || LinearElement2Reference == null)
                throw new Exception("Null referenced element");


            if (LinearElement1Reference.State != State.Valid || LinearElement2Reference.State != State.Valid)
                return null;
            
            if(StartPoint!=null)
                m_nearestPoint1 = StartPoint.Coordinates;

            if (EndPoint != null)
                m_nearestPoint2 = EndPoint.Coordinates;

            LinearElement baseElement = LinearElement1Reference.BaseGeometry;
            LinearElement aheadElement = LinearElement2Reference.BaseGeometry;

            // A complex element is replaced by what Helpers.SingleArcInComplex returns before the
            // line is computed.
            if (baseElement is Bentley.RalmeNo.LinearGeometry.LinearComplex)
                baseElement = Helpers.SingleArcInComplex(baseElement);

            if (aheadElement is Bentley.RalmeNo.LinearGeometry.LinearComplex)
                aheadElement = Helpers.SingleArcInComplex(aheadElement);

                     

            // The line leaves each element at its offset and angle; the nearest points pick among
            // the solutions.
            Line line =  Line.CreateTangentToTwoElements(baseElement, aheadElement, OffsetToFirst.Value, AngleToFirst.Value, OffsetToSecond.Value, AngleToSecond.Value, m_nearestPoint1, m_nearestPoint2);
                        
            return line;
        
        }

        /// <summary>
        /// Method to set the nearest points
        /// </summary>
        /// <param name="startPoint"></param>
        /// <param name="endPoint"></param>
        public void SetNearestPoints(DPoint3d startPoint,DPoint3d endPoint)
        {
            // Throws NullReferenceException if either constrained point is missing. The next
            // ConstructLine uses these coordinates as the nearest points.
            StartPoint.SetCoordinates(startPoint);
            EndPoint.SetCoordinates(endPoint);
        }

        /// <summary>
        /// Overridden method to check the intergrity of the model
        /// </summary>
        /// <param name="report"></param>
        protected override  void CheckIntegrity(Bentley.RalmeNo.Objects.ModelIntegrityReport report)
        {
            // Each missing item is logged separately, so one call can report several problems.
            base.CheckIntegrity(report);

            if (LinearElement1Reference == null)
            {
                report.AddLog(true, this, " : Missing LinearElement1Reference.");
            }

            if (LinearElement2Reference == null)
            {
                report.AddLog(true, this, " : Missing LinearElement2Reference.");
            }

            // The value checks read the entry only when it exists; a missing entry is reported by
            // the null checks.
            if (OffsetToFirst != null && double.IsNaN(OffsetToFirstValue))
            {
                report.AddLog(true, this, " : Missing OffsetToFirstValue.");
            }
            if (OffsetToFirst == null)
            {
                report.AddLog(true, this, " : Missing OffsetToFirst.");
            }

            if (AngleToFirst != null && double.IsNaN(AngleToFirstValue))
            {
                report.AddLog(true, this, " : Missing AngleToFirstValue.");
            }

            if (AngleToFirst == null)
            {
                report.AddLog(true, this, " : Missing AngleToFirst.");
            }
            if (OffsetToSecond != null && double.IsNaN(OffsetToSecondValue))
            {
                report.AddLog(true, this, " : Missing OffsetToSecondValue.");
            }
            if (OffsetToSecond == null)
            {
                report.AddLog(true, this, " : Missing OffsetToSecond.");
            }

            if (AngleToSecond != null && double.IsNaN(AngleToSecondValue))
            {
                report.AddLog(true, this, " : Missing AngleToSecondValue.");
            }

            if (AngleToSecond == null)
            {
                report.AddLog(true, this, " : Missing AngleToSecond.");
            }

            // A missing point also makes the matching LinearElement reference null, so that case
            // logs two messages.
            if(StartPoint==null)
                report.AddLog(true, this, " : Missing StartPoint.");

            if (EndPoint == null)
                report.AddLog(true, this, " : Missing EndPoint.");
        }

        /// <summary>
        /// Reverse the direction
        /// </summary>
        protected override void Reverse(SegmentDefinitionMethod method)
        {
            // Swaps the constrained points first, so the start and end references trade elements.
            SwitchConstrainedPoints((ushort)TargetTag.ConstrainedPoint1, (ushort)TargetTag.ConstrainedPoint2);

            // Swaps the offset entries between tags. The second is removed, the first tag's slot
            // is replaced with the second entry, and the first entry is added under the second
            // tag. For example, offset A at tag 1 and B at tag 3 become B at tag 1 and A at tag 3.
            Entry offsetToFirst = GetEntry((ushort)EntryTag.OffsetToFirst);
            Entry offsetToSecond = GetEntry((ushort)EntryTag.OffsetToSecond);
            RemoveEntry((ushort)EntryTag.OffsetToSecond, offsetToSecond);
            ReplaceEntry((ushort)EntryTag.OffsetToFirst, offsetToFirst, offsetToSecond);
            AddEntry((ushort)EntryTag.OffsetToSecond, offsetToFirst);

            // Same three-step swap for the angle entries. The targets are rebuilt afterwards with
            // the new pairing.
            Entry angleToFirst = GetEntry((ushort)EntryTag.AngleToFirst);
            Entry angleToSecond = GetEntry((ushort)EntryTag.AngleToSecond);
            RemoveEntry((ushort)EntryTag.AngleToSecond, angleToSecond);
            ReplaceEntry((ushort)EntryTag.AngleToFirst, angleToFirst, angleToSecond);
            AddEntry((ushort)EntryTag.AngleToSecond, angleToFirst);
            ConstructTargets();

        }

        /// <summary>
        /// This rule keeps no origin point entry, so this is always null.
        /// </summary>
        internal override Entry OriginPointEntry
        {
            get { return null; }
        }



        /// <summary>
        /// The target entity when it is a PointEntity2d. The as cast gives null for any other
        /// target.
        /// </summary>
        internal override PointEntity2d OriginPointEntity
        {
            get
            {
                return TargetEntity as PointEntity2d;
            }
        }
    }
}
