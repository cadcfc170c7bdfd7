/*
 * Ties a 3D point entity (reference) to a terrain model entity (associated) and stores two
 * distances in entries tagged 1 and 2: how far the point's elevation lies from the top and from
 * the bottom of the terrain's Z range. The public constructor adds both entries and computes them.
 * Evaluate recomputes them and persists the rule, and CheckIntegrity reports a missing entry. Only
 * the terrain's 3D range is read, not its surface at the point's XY position.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.RalmeNo.TerrainModel;
    using Bentley.GeometryNET;
    using Bentley.TerrainModelNET;

    /// <remarks>
    /// Entity association that relates a 3D point to the DEM extends. 
    /// </remarks>
    public class Pnt3dToDTMEntityAssociatorRule : RuleAssociatorBase
    {
        /// <summary>
        /// Adds no entries and runs no calculation; Create builds instances through it.
        /// </summary>
        protected Pnt3dToDTMEntityAssociatorRule()
        {
        }

        internal static Pnt3dToDTMEntityAssociatorRule Create()
        {
            return new Pnt3dToDTMEntityAssociatorRule();
        }

        /// <remarks>
        /// Creates an entity association between a 3D point and a DEM. Here the point is considered as the reference entity and 
        /// the DTM as the association entity
        /// </remarks>
        /// <param name="referencePoint">
        /// The reference point
        /// </param>
        /// <param name="associationEntity">
        /// The association DTM
        /// </param>
        public Pnt3dToDTMEntityAssociatorRule(PointEntity3d referencePoint,  DTMEntity associationEntity) : base(referencePoint, associationEntity)
        {
            AddEntry((uint)EntryTag.MinVerticalOffset, new DistanceEntry(0.0));
            AddEntry((uint)EntryTag.MaxVerticalOffset, new DistanceEntry(0.0));
            CalculateValues();
        }

        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, System.Collections.Generic.IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            CalculateValues();
            objectSpace.PersistChanges(this);
            return new RuleEvaluationReport();
        }

        public DistanceEntry MinVerticalOffset
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.MinVerticalOffset);
            }
        }

        public DistanceEntry MaxVerticalOffset
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.MaxVerticalOffset);
            }
        }

        /// <summary>
        /// Requires the reference to be a PointEntity3d and the associated entity a DTMEntity.
        /// Otherwise the as casts give null and the next lines throw.
        /// </summary>
        private void CalculateValues()
        {
            PointEntity3d point = ReferenceEntity as PointEntity3d;
            DTMEntity       dtm = AssociatedEntity as DTMEntity;

            // Example: an elevation of 120 and terrain Z from 90 to 110 give |120 - 110| = 10 here
            // and |120 - 90| = 30 on the next line.
            MinVerticalOffset.Value = System.Math.Abs(point.Elevation - dtm.DTM.Range3d.High.Z);
            MaxVerticalOffset.Value = System.Math.Abs(point.Elevation - dtm.DTM.Range3d.Low.Z);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (MinVerticalOffset == null)
            {
                report.AddLog(true, this, " : Missing MinVerticalOffset.");
            }
            if (MaxVerticalOffset == null)
            {
                report.AddLog(true, this, " : Missing MaxVerticalOffset.");
            }            
        }

        /// <summary>
        /// Tags 1 and 2 are the keys of the two entries the constructor adds; GetEntry reads each
        /// one back by the same key.
        /// </summary>
        public enum EntryTag
        {
            MinVerticalOffset     = 1,
            MaxVerticalOffset     = 2,
            MinDTMPoint           = 3,
            MaxDTMPoint           = 4
        }
    }
}
