using System;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>Defines a Circle from 2 points on the circle and a radius.</summary>
    public class CircleBy2ThroughPointsRadiusRule : CircleBy2ThroughPointsRule
    {
        // Entry Tag Enumeration 
        /// <summary>Defines Tags for EntryRules owned by this Class</summary>
        public enum EntryTag
        {
            /// <summary>Tag for the radius of the Circle.</summary>
            Radius = 11
        }
        //
        // Entries
        //
        #region Entries
        /// <summary>Gets the radius</summary>
        public RadiusEntry Radius { get { return (RadiusEntry)GetEntry((uint)EntryTag.Radius); } }
        #endregion

        /// <summary>
        /// Protected default Constructor for persistence
        /// </summary>
        protected CircleBy2ThroughPointsRadiusRule()
            : base()
        { }


        /// <summary>
        /// Internal creation function for persistence
        /// </summary>
        internal static CircleBy2ThroughPointsRadiusRule Create()
        {
            return new CircleBy2ThroughPointsRadiusRule();
        }

        /// <summary>Creates instance of the CircleRule rule</summary>
        /// <param name="civilModel">The owning Civil model.</param>
        /// <param name="startPnt2d">The start 2D point geometry entry.</param>
        /// <param name="endPnt2d">The end 2D point geometry entry.</param>
        /// <param name="radius">A Radius distance entry geometry entry.</param>
        /// <param name="factory">PointEntry2d factory to create new target entities.</param>
        public CircleBy2ThroughPointsRadiusRule(CivilModel civilModel, PointEntry startPnt2d, PointEntry endPnt2d, RadiusEntry radius, OptionEntry<CircleSide> circleSide,
            IPointEntity2dFactory factory)
            : base(civilModel, radius.Parameter, startPnt2d, endPnt2d, circleSide)
        {
            // The radius is stored under tag 11, which is kept apart from the tags the base point
            // rule uses.
            AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
            ConstructTargets(factory);
        }

        /// <summary>
        /// Return radius
        /// </summary>
        /// <returns>rad</returns>
        public override double GetRadius()
        {
            // Throws if the Radius entry is missing; CheckIntegrity reports that case.
            return Radius.Value;
        }

        /// <summary>Checks the integrity of this CircleBy2ThroughPointsRadiusRule</summary>
        /// <param name="report">integrity problem report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (Radius == null) { report.AddLog(true, this, " : Missing Radius."); }
        }

        /// <summary>
        /// Reverse
        /// </summary>
        internal override void Reverse()
        {
            // Adds nothing beyond the base reversal; the radius has no direction.
            base.Reverse();
        }
    }
}
