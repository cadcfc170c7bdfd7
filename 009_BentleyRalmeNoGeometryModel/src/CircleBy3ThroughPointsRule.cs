using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>Defines a Circle from 3 points on the circle.</summary>
    public class CircleBy3ThroughPointsRule : CircleRule
    {
        // Entry Tag Enumeration 
        /// <summary>Defines Tags for EntryRules owned by this Class</summary>
        public enum EntryTag
        {
            /// <summary>Tag for 2D point at which to start the Circle.</summary>
            StartPoint =  1,
            /// <summary>Tag for 2D point at which to stop the Circle.</summary>
            EndPoint =  2,
            /// <summary>Tag for 2D point that the Circle passes through.</summary>
            ThruPoint =  3
        }

        /// <summary>
        /// Protected default Constructor for persistence
        /// </summary>
        protected CircleBy3ThroughPointsRule()
            : base()
        { }


        /// <summary>
        /// Internal creation function for persistence
        /// </summary>
        internal static CircleBy3ThroughPointsRule Create()
        {
            return new CircleBy3ThroughPointsRule();
        }

        /// <summary>Creates instance of the CircleRule rule</summary>
        /// <param name="civilModel">The owning Civil model.</param>
        /// <param name="startPnt2d">The start 2D point geometry entry.</param>
        /// <param name="endPnt2d">The end 2D point geometry entry.</param>
        /// <param name="thruPnt2d">The thru 2D point geometry entry.</param>
        /// <param name="factory">PointEntry2d factory to create new target entities.</param>
        public CircleBy3ThroughPointsRule(CivilModel civilModel, PointEntry startPnt2d, PointEntry endPnt2d,
            PointEntry thruPnt2d, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            AddEntry((uint)EntryTag.StartPoint, startPnt2d.ShallowCopy());
            AddEntry((uint)EntryTag.EndPoint, endPnt2d.ShallowCopy());
            AddEntry((uint)EntryTag.ThruPoint, thruPnt2d.ShallowCopy());
            ConstructTargets(factory);
        }

        //
        // Entries
        //
        #region Entries
        /// <summary>Gets the Start point of the Circle.</summary>
        public PointEntry StartPoint { get { return (PointEntry)GetEntry((uint)EntryTag.StartPoint); } }
        /// <summary>Gets the End point of the Circle.</summary>
        public PointEntry EndPoint { get { return (PointEntry)GetEntry((uint)EntryTag.EndPoint); } }
        /// <summary>Gets the Thru point of the Circle.</summary>
        public PointEntry ThruPoint { get { return (PointEntry)GetEntry((uint)EntryTag.ThruPoint); } }
        #endregion

        //
        // Methods
        //

        /// <summary>
        /// Create circle by 3 through points
        /// </summary>
        /// <returns>circular arc</returns>
        protected override CircularArc ConstructCircle()
        {
            // The argument order is start, end, then through. Collinear or coincident points may
            // make Create3 return null, and then the circle is invalid.
            return  CircularArc.Create3(StartPoint.PointElement.Coordinates, EndPoint.PointElement.Coordinates
                , ThruPoint.PointElement.Coordinates);
        }

        /// <summary>Checks the integrity of this CircleBy3ThroughPointsRule</summary>
        /// <param name="report">integrity problem report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (StartPoint == null) { report.AddLog(true, this, " : Missing StartPoint."); }
            if (EndPoint == null) { report.AddLog(true, this, " : Missing EndPoint."); }
            if (ThruPoint == null) { report.AddLog(true, this, " : Missing ThruPoint."); }
        }

    }
}
