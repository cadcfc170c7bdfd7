/*
 * Ties a profile entity (reference) to a terrain model entity (associated) and stores two vertical
 * offsets between their Z ranges, in entries tagged 1 and 2. The public constructor adds both
 * entries and computes them. Evaluate recomputes them and persists the rule, and CheckIntegrity
 * reports a missing entry. Only the two 3D range boxes are compared, not elevations at matching
 * positions.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.RalmeNo.TerrainModel;
    using Bentley.GeometryNET;

    /// <summary>Entity association that relates a profile entity to a DTM entity</summary>
    public class ProfileEntityToDTMEntityAssociatorRule : RuleAssociatorBase
    {
        /// <summary>
        /// Adds no entries and runs no calculation; Create builds instances through it.
        /// </summary>
        protected ProfileEntityToDTMEntityAssociatorRule()
        {
        }

        internal static ProfileEntityToDTMEntityAssociatorRule Create()
        {
            return new ProfileEntityToDTMEntityAssociatorRule();
        }

        /// <summary>Constructor that defines a profile entity association with a DTM</summary>
        /// <param name="referenceElement">The reference profile entity</param>
        /// <param name="associationElement">The association DTM</param>
        public ProfileEntityToDTMEntityAssociatorRule(ProfileEntity referenceElement, DTMEntity associationElement) : base(referenceElement, associationElement)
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
        /// Requires the reference to be a ProfileEntity and the associated entity a DTMEntity.
        /// Otherwise the as casts give null and the next lines throw.
        /// </summary>
        private void CalculateValues()
        {
            ProfileEntity profile = ReferenceEntity as ProfileEntity;
            DTMEntity    terrain = AssociatedEntity as DTMEntity;

            // Pairs the profile's lowest Z with the terrain's highest; the next line pairs the
            // profile's highest Z with the terrain's lowest. Example: a profile with Z from 50 to
            // 60 and terrain from 40 to 55 give |50 - 55| = 5 and |60 - 40| = 20.
            MinVerticalOffset.Value = System.Math.Abs(profile.ProfileGeometry.Range.Low.Z  - terrain.DTM.Range3d.High.Z);
            MaxVerticalOffset.Value = System.Math.Abs(profile.ProfileGeometry.Range.High.Z - terrain.DTM.Range3d.Low.Z);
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

        public enum EntryTag
        {
            MinVerticalOffset     = 1,
            MaxVerticalOffset     = 2
        }
    }
}
