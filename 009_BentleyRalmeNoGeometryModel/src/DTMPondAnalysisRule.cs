/*
 * Computes a pond from a DTM at an analysis point and publishes its area, depth, elevation and
 * volume as entries. The pond boundary becomes the rule's target LinearEntity3d. The constructor
 * stores the DTM and point as mandatory references, registers the four entries and then builds the
 * geometry straight away. Later rebuilds only happen when the application asks for an evaluation.
 * ConstructTarget drapes the point and calls the DTM pond calculation. ConstructGeometry then
 * creates or updates the target from that result, using a marked placeholder line when there is no
 * pond.
 */
using System;
using System.Collections.Generic;

using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.GMInternal;
using Bentley.RalmeNo.Objects.DataNonInt;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The DTMPondAnalysisRule class defines a Rule based public API object
    /// 
    /// Rule Entity Instance Hierarchy
    /// 
    /// |_ DTMPondAnalysisRule            this
    ///    |_ DTMPondAnalysisComponent
    /// </summary>
    public class DTMPondAnalysisRule : BaseGeometricRule
    {
        #region References

        /// <summary>
        /// These values are the keys shared by AddMandatoryReferenceEntity and GetReferenceEntity;
        /// a reference stored under one tag can only be read back with that same tag.
        /// </summary>
        private enum ReferenceTags : uint
        {
            DTMEntity = 10,
            AnalysisPoint = 20
        }

        #endregion

        #region Target Geometry Entities

        private enum TargetTags : uint
        {
            TargetGeometry = 10
        }

        #endregion

        #region Entries

        /// <summary>
        /// Each value is the key both the constructor and the matching Pond* property use for one
        /// entry, so both sides have to agree.
        /// </summary>
        private enum EntryTags : uint
        {
            Volume = 10,
            Depth = 20,
            Elevation = 30,
            Area = 40
        }

        #endregion

        #region private methods

        protected DTMPondAnalysisRule() { }
        internal static DTMPondAnalysisRule Create()
        { return new DTMPondAnalysisRule(); }

        /// <summary>
        /// When this is non-null, InternalDTM returns it instead of the referenced entity's DTM, so
        /// pond calculations run on the clipped surface.
        /// </summary>
        private DTM m_clippedDTM;
        /// <summary>
        /// This is used only to create a target entity when none exists yet; if it is null and
        /// there is no target, no target entity is created.
        /// </summary>
        private ILinearEntity3dFactory m_factory;

        #endregion

        public DTMPondAnalysisRule(Bentley.RalmeNo.Model.CivilModel civilModel, DTMEntity referenceDTMEntity,
                                PointEntity3d analysisPoint, AreaEntry pondAreaEntry, DistanceEntry pondDepthEntry,
                                DistanceEntry pondElevationEntry, VolumeEntry pondVolumeEntry,
                                ILinearEntity3dFactory factory, IObjectTracker objectSpace)
            : base(civilModel)
        {
            m_factory = factory;

            // References and entries must be registered before ConstructGeometry runs, because
            // ConstructTarget reads the DTM, the point and all four entries.
            AddMandatoryReferenceEntity((uint)ReferenceTags.DTMEntity, referenceDTMEntity);
            AddMandatoryReferenceEntity((uint)ReferenceTags.AnalysisPoint, analysisPoint);
            AddEntry((uint)EntryTags.Area, pondAreaEntry);
            AddEntry((uint)EntryTags.Depth, pondDepthEntry);
            AddEntry((uint)EntryTags.Elevation, pondElevationEntry);
            AddEntry((uint)EntryTags.Volume, pondVolumeEntry);

            ConstructGeometry(objectSpace);

        }

        #region Rule Class API

        public PointEntity3d AnalysisPoint
        {
            get { return GetReferenceEntity<PointEntity3d>((uint)ReferenceTags.AnalysisPoint); }
        }

        public DTMEntity ReferenceDTMEntity
        {
            get { return GetReferenceEntity<DTMEntity>((uint)ReferenceTags.DTMEntity); }
        }

        /// <summary>
        /// The clipped DTM wins first, then the referenced entity's DTM; the result is null only
        /// when neither is available.
        /// </summary>
        public Bentley.TerrainModelNET.DTM InternalDTM
        {
            get 
            {
                // we need to check if there is a clipped DTM
                if (m_clippedDTM != null)
                    return m_clippedDTM;

                // Now look for the main DTM
                if (ReferenceDTMEntity != null)
                    return ReferenceDTMEntity.DTM;

                return null;
            }
        }

        /// <summary>
        /// This does not trigger a recalculation; the new surface is used at the next
        /// ConstructTarget. Passing null reverts to the referenced DTM.
        /// </summary>
        public void SetClippedDTM(DTM clippedDTM)
        {
            m_clippedDTM = clippedDTM;
        }

        public AreaEntry PondArea
        {
            get { return GetEntry((uint)EntryTags.Area) as AreaEntry; }
        }

        public DistanceEntry PondDepth
        {
            get { return GetEntry((uint)EntryTags.Depth) as DistanceEntry; }
        }

        public DistanceEntry PondElevation
        {
            get { return GetEntry((uint)EntryTags.Elevation) as DistanceEntry; }
        }

        public VolumeEntry PondVolume
        {
            get { return GetEntry((uint)EntryTags.Volume) as VolumeEntry; }
        }

        public LinearEntity3d TargetPond
        {
            get { return TargetEntity as LinearEntity3d; }
        }
        #endregion

        /// <summary>
        /// Returns the pond boundary as a LinearComplex and writes the four results into the
        /// entries. When the DTM reference exists but there is no usable pond, it returns null with
        /// every entry set to 0.
        /// </summary>
        public LinearElement ConstructTarget()
        {
            LinearElement linearElement = null;

            // Only the reference is checked here, but the surface used below comes from
            // InternalDTM, which may be the clipped DTM.
            if (GetReferenceEntity<DTMEntity>((uint)ReferenceTags.DTMEntity) != null)
            {
                DTM dtm = InternalDTM;
                DPoint3d analysisPointCoord = AnalysisPoint.Coordinates;

                try
                {
                    DTMDrapedPoint drapedPoint = dtm.DrapePoint(analysisPointCoord);
                    // A point that lies in a void or off the surface has no pond, so the entries
                    // are zeroed and the method returns before calculating.
                    if ((drapedPoint.Code == DTMDrapedPointCode.Void) || (drapedPoint.Code == DTMDrapedPointCode.OutsideDTM))
                    {
                        this.PondArea.Value = 0;
                        this.PondDepth.Value = 0;
                        this.PondVolume.Value = 0;
                        this.PondElevation.Value = 0;
                        return null;
                    }

                    // The draped coordinates put the point on the surface; only X and Y are passed
                    // on to the pond calculation.
                    analysisPointCoord = drapedPoint.Coordinates;
            
                    try
                    {
                        PondCalculation pondResult = dtm.CalculatePond(analysisPointCoord.X, analysisPointCoord.Y, 0);
                        if (pondResult != null)
                        {
                            // A result counts only when it is flagged as calculated and has at
                            // least one boundary feature; otherwise linearElement stays null.
                            if ((pondResult.Calculated) && (pondResult.PondFeatures.Length > 0))
                            {
                                List<LineString3d> linearStrings = new List<LineString3d>();
                                // Each pond feature becomes its own line string, so a pond with,
                                // for example, two separate boundaries gives a complex of two
                                // elements.
                                foreach (DTMDynamicFeatureInfo pondElement in pondResult.PondFeatures)
                                {
                                    DPoint3d[] rawPoints = pondElement.FeaturePoints;
                                    linearStrings.Add(new LineString3d(rawPoints));                            
                                }

                                this.PondArea.Value = pondResult.Area;
                                this.PondDepth.Value = pondResult.Depth;
                                this.PondVolume.Value = pondResult.Volume;
                                this.PondElevation.Value = pondResult.Elevation;

                                LinearElement[] lStrings = linearStrings.ToArray();
                                linearElement = new LinearComplex(lStrings);
                            }
                        }
                    }
                    catch { }
                }
                catch { }

                // This catches every case that produced no geometry: a null or uncalculated
                // result, no features, or an exception swallowed by either catch above.
                if (linearElement == null)
                {
                    this.PondArea.Value = 0;
                    this.PondDepth.Value = 0;
                    this.PondVolume.Value = 0;
                    this.PondElevation.Value = 0;
                }
            }

            return linearElement;
        }

        /// <summary>
        /// Runs from both the constructor and EvaluateTarget, and keeps the target entity in step
        /// with the latest ConstructTarget result.
        /// </summary>
        private void ConstructGeometry(IObjectTracker objectSpace)
        {
            LinearEntity3d linearEntity3d = TargetPond;
            LinearElement lineString = ConstructTarget();
            if (lineString == null)
            {
                // With no pond and no existing target, a target is still created so the rule has
                // one, but it is marked UnDefined.
                if ((m_factory != null) && (linearEntity3d == null))
                {
                    // The two-point line from (0,0,0) to (1,1,0) is placeholder geometry; it is
                    // not derived from the DTM.
                    lineString = new LineString3d(new DPoint3d(0, 0, 0), new DPoint3d(1, 1, 0));
                    linearEntity3d = m_factory.CreateLinearEntity3d(lineString);
                    linearEntity3d.State = State.UnDefined;
                    SetTargetEntity(linearEntity3d);
                }
                // An existing target is persisted as is in the no-pond case; its previous geometry
                // and state are left untouched.
                objectSpace.PersistChanges(linearEntity3d);
                return;
            }

            // A newly created target gets the pond geometry from the factory, and its State is not
            // set here.
            if ((m_factory != null) && (linearEntity3d == null))
            {
                linearEntity3d = m_factory.CreateLinearEntity3d(lineString);
                SetTargetEntity(linearEntity3d);
            }
            else if (linearEntity3d != null)
            {
                //Set Geometry
                linearEntity3d.AssignGeometry(lineString);
                linearEntity3d.State = State.Valid;                     // This may not be a "valid" entity
            }

            objectSpace.PersistChanges(linearEntity3d);
        }
        

        #region Rule Entity Class API

        /// <summary>
        /// Evaluation repeats the same steps as construction, so results and target geometry are
        /// recomputed from the current DTM and point.
        /// </summary>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            ConstructGeometry(objectSpace);
        }

        /// <summary>
        /// The rule is only re-evaluated when the application explicitly requests it, not
        /// automatically when its references change.
        /// </summary>
        public override EvaluationMode EvaluationMode
        {
            get { return EvaluationMode.UponApplicationRequest; }
        }

        public override GeometricEntity TargetGeometricEntity
        {
            get { return TargetPond; }
        }


        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            // Every evaluation reports the target as modified, whether or not the pond actually
            // changed.
            yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Modified, TargetPond);
        }

        /// <summary>
        /// Each missing reference, entry or target adds its own log entry with the error flag set,
        /// so one check can log up to seven problems.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if(AnalysisPoint == null)
                report.AddLog(true, this, " : Missing AnalysisPoint.");
            if(ReferenceDTMEntity == null)
                report.AddLog(true, this, " : Missing TargetMeshComponent.");
            if(TargetPond == null)
                report.AddLog(true, this, " : Missing TargetPond.");
            if(PondVolume == null)
                report.AddLog(true, this, " : Missing PondVolume.");
            if(PondElevation == null)
                report.AddLog(true, this, " : Missing PondElevation.");
            if(PondDepth == null)
                report.AddLog(true, this, " : Missing PondDepth.");
            if(PondArea == null)
                report.AddLog(true, this, " : Missing PondArea.");
        }

        /// <summary>
        /// This is the tag under which SetTargetEntity stores the pond and from which TargetEntity
        /// reads it back.
        /// </summary>
        protected override uint TargetEntityTag
        {
            get { return (uint)TargetTags.TargetGeometry; }
        }

        #endregion
    }
}
