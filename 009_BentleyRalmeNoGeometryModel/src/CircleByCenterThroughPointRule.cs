using System;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>Defines a Circle from a center and a point on the circle.</summary>
    public class CircleByCenterThroughPointRule : CircleRule
    {
        // Entry Tag Enumeration 
        /// <summary>Defines Tags for EntryRules owned by this Class</summary>
        public enum EntryTag
        {
            /// <summary>Tag for 2D center point of the Circle.</summary>
            CenterPoint =  1,
            /// <summary>Tag for 2D point that the Circle passes through.</summary>
            ThruPoint =  2
        }

        /// <summary>
        /// Protected default Constructor for persistence
        /// </summary>
        protected CircleByCenterThroughPointRule()
            : base()
        { }


        /// <summary>
        /// Internal creation function for persistence
        /// </summary>
        internal static CircleByCenterThroughPointRule Create()
        {
            return new CircleByCenterThroughPointRule();
        }

        /// <summary>Creates instance of the CircleRule rule</summary>
        /// <param name="civilModel">The owning Civil model.</param>
        /// <param name="centerPnt2d">The center 2D point geometry entry.</param>
        /// <param name="thruPnt2d">A thru 2D point geometry entry.</param>
        /// <param name="factory">PointEntry2d factory to create new target entities.</param>
        public CircleByCenterThroughPointRule(CivilModel civilModel, PointEntry centerPnt2d, PointEntry thruPnt2d, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            AddEntry((uint)EntryTag.CenterPoint, centerPnt2d.ShallowCopy());
            AddEntry((uint)EntryTag.ThruPoint, thruPnt2d.ShallowCopy());
            ConstructTargets(factory);
        }
        
        //
        // Entries
        //
        #region Entries
        /// <summary>Gets the CenterPoint of the Circle.</summary>
        public PointEntry CenterPoint { get { return (PointEntry)GetEntry((uint)EntryTag.CenterPoint); } }
        /// <summary>Gets the ThruPoint of the Circle.</summary>
        public PointEntry ThruPoint { get { return (PointEntry)GetEntry((uint)EntryTag.ThruPoint); } }
        #endregion
        //
        // Methods
        //

        /// <summary>
        /// Create circle by center and through
        /// </summary>
        /// <returns>circular arc</returns>
        protected override CircularArc ConstructCircle()
        {
            DPoint3d thruPoint = ThruPoint.PointElement.Coordinates;
            double radius = CenterPoint.PointElement.Coordinates.DistanceXY(thruPoint);
            // A through point that coincides with the center gives a zero radius. Returning null
            // then marks the rule invalid and makes EvaluateTarget set the center to the origin.
            if (radius == 0) return null;
            // The distance is measured in XY only, so a difference in Z does not change the
            // radius. For example, center (0,0) and through point (3,4) give radius 5.
            return CircularArc.Create1(CenterPoint.PointElement.Coordinates, radius, 0, 2*Math.PI);
        }

        /// <summary>Checks the integrity of this CircleByCenterThroughPointRule</summary>
        /// <param name="report">integrity problem report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (CenterPoint == null) { report.AddLog(true, this, " : Missing CenterPoint."); }
            if (ThruPoint == null) { report.AddLog(true, this, " : Missing ThruPoint."); }
        }

        /// <summary>
        /// Reverse CircleByCenterThroughPointRule
        /// </summary>
        internal override void Reverse()
        {
            
        }
    }
}
