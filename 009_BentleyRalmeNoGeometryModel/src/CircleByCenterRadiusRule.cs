using System;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>Defines a Circle from a center and radius.</summary>
    public class CircleByCenterRadiusRule : CircleRule
    {
        // Entry Tag Enumeration 
        /// <summary>Defines Tags for EntryRules owned by this Class</summary>
        public enum EntryTag
        {
            /// <summary>Tag for 2D center point of the Circle.</summary>
            CenterPoint =  0,
            /// <summary>Tag for distance value specifying the radius of the Circle</summary>
            Radius = 1
        }

        /// <summary>
        /// Protected default Constructor for persistence
        /// </summary>
        protected CircleByCenterRadiusRule()
            : base()
        { }


        /// <summary>
        /// Internal creation function for persistence
        /// </summary>
        internal static CircleByCenterRadiusRule Create()
        {
            return new CircleByCenterRadiusRule();
        }

        /// <summary>Creates instance of the CircleRule rule</summary>
        /// <param name="civilModel">The owning Civil model.</param>
        /// <param name="centerPnt2d">The center point geometry entry.</param>
        /// <param name="radius">A Radius distance geometry entry.</param>
        /// <param name="factory">PointEntry2d factory to create new target entities.</param>
        public CircleByCenterRadiusRule(CivilModel civilModel, PointEntry centerPnt2d, RadiusEntry radius, IPointEntity2dFactory factory)
            : base(civilModel, radius.Parameter)
        {
            AddEntry((uint)EntryTag.CenterPoint, centerPnt2d.ShallowCopy());
            AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
            ConstructTargets(factory);
        }

        //
        // Entries
        //
        #region Entries
        /// <summary>Gets the CenterPoint of the Circle.</summary>
        public PointEntry CenterPoint { get { return (PointEntry)GetEntry((uint)EntryTag.CenterPoint); } }
        /// <summary>Gets the Radius of the Circle.</summary>
        public RadiusEntry Radius { get { return (RadiusEntry)GetEntry((uint)EntryTag.Radius); } }
        #endregion
        //
        // Methods
        //

        /// <summary>
        /// Constructs the circle
        /// </summary>
        /// <returns>circular arc</returns>
        protected override CircularArc ConstructCircle()
        {
            // A full circle from 0 to 2π. The radius is passed through unchecked, unlike the zero
            // guard in the center-through-point rule.
            return CircularArc.Create1(CenterPoint.PointElement.Coordinates, Radius.Value, 0, 2*Math.PI);
        }

        /// <summary>Checks the integrity of this CircleByCenterRadiusRule</summary>
        /// <param name="report">integrity problem report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (CenterPoint == null) { report.AddLog(true, this, " : Missing CenterPoint."); }
            if (Radius == null) { report.AddLog(true, this, " : Missing Radius."); }
        }

        /// <summary>
        /// Reverse CircleByCenterRadiusRule
        /// </summary>
        internal override void Reverse()
        {
            
        }
    }
}
