/*
 * Builds a target terrain from the elevation difference between two reference terrains, each
 * optionally shifted by its own vertical offset. The constructors store the second reference and
 * the offsets under the tags below, create an empty target through the factory, register this rule
 * as its source and compute it at once through UpdateDTM. ConstructTarget needs both references
 * valid and triangulated. It then offsets clones, takes the delta, tags its features, and appends
 * it to the rolled-back target when that target has several sources. Replacing the second
 * reference recomputes the target, while the offset setters only store the new values.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Geometry;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Geometry.Services.Triangulation;
    using Bentley.GeometryNET;
    using Bentley.RalmeNo.TerrainModel;
    using Bentley.TerrainModelNET;

    public class DTMEntityByDeltaDTMRule : BaseDTMEntityDeltaRule
    {
        /// <summary>
        /// Leaves references, entries and target unset; Create is the internal way to obtain such
        /// an instance.
        /// </summary>
        protected DTMEntityByDeltaDTMRule () : base () {}

        static internal DTMEntityByDeltaDTMRule Create ()
        {
            return new DTMEntityByDeltaDTMRule ();
        }

        public DTMEntityByDeltaDTMRule (CivilModel civilModel, DTMEntity referenceDTMEntity1, DTMEntity referenceDTMEntity2, IDTMEntityFactory factory) : base (civilModel, referenceDTMEntity1)
        {
            AddMandatoryReferenceEntity ((uint) ReferenceTag.ReferenceDTMEntity2, referenceDTMEntity2);

            // The target must exist before UpdateDTM runs, because ConstructTarget returns null
            // when TargetDTMEntity is null.
            SetTargetDTMEntity (factory.CreateDTMEntity (new DTM ()));
            TargetDTMEntity.AddSource (this);

            // This constructor stores no offset entries, and ConstructTarget skips any offset that
            // is null.
            UpdateDTM (null);
        }

        public DTMEntityByDeltaDTMRule (CivilModel civilModel, DTMEntity referenceDTMEntity1, DTMEntity referenceDTMEntity2, DeltaZEntry verticalOffset1, DeltaZEntry verticalOffset2, OptionEntry<DeltaOption> deltaOption, IDTMEntityFactory factory)
            : base (civilModel, referenceDTMEntity1, deltaOption)
        {
            AddMandatoryReferenceEntity ((uint) ReferenceTag.ReferenceDTMEntity2, referenceDTMEntity2);

            AddEntry ((uint) ReferenceTag.VerticalOffset1, verticalOffset1);
            AddEntry ((uint) ReferenceTag.VerticalOffset2, verticalOffset2);

            SetTargetDTMEntity (factory.CreateDTMEntity (new DTM ()));
            TargetDTMEntity.AddSource (this);

            UpdateDTM (null);
        }

        public DTMEntity ReferenceDTMEntity2
        {
            get
            {
                return GetReferenceEntity<DTMEntity> ((uint) ReferenceTag.ReferenceDTMEntity2);
            }
        }

        public DeltaZEntry VerticalOffset1
        {
            get
            {
                return (DeltaZEntry) GetEntry ((uint) ReferenceTag.VerticalOffset1);
            }
        }

        public DeltaZEntry VerticalOffset2
        {
            get
            {
                return (DeltaZEntry) GetEntry ((uint) ReferenceTag.VerticalOffset2);
            }
        }

    #region Model integrity

        /// <summary>
        /// Each missing item is logged separately, so a rule lacking both offsets produces two
        /// entries.
        /// </summary>
        protected override void CheckIntegrity (ModelIntegrityReport report)
        {
            base.CheckIntegrity (report);

            if (ReferenceDTMEntity2 == null)
                report.AddLog (true, this, " : Missing ReferenceDTMEntity2.");

            if (VerticalOffset1 == null)
                report.AddLog (true, this, " : Missing VerticalOffset1.");

            if (VerticalOffset2 == null)
                report.AddLog (true, this, " : Missing VerticalOffset2.");
        }

        /// <summary>
        /// These values key the reference and entry slots, so changing one detaches data already
        /// stored under the old value.
        /// </summary>
        internal enum ReferenceTag : int
        {
            ReferenceDTMEntity2 = 2,
            VerticalOffset1     = 3,
            VerticalOffset2     = 4,
        }

    #endregion

    #region Modifications

        public void SetReferenceDTMEntity2 (DTMEntity dtmEntity)
        {
            // The target is recomputed right away so it follows the new second terrain.
            ReplaceReferenceEntity ((uint) ReferenceTag.ReferenceDTMEntity2, ReferenceDTMEntity2, dtmEntity);

            UpdateDTM (null);
        }

        public void SetVerticalOffset1 (DeltaZEntry verticalOffset)
        {
            // A shallow copy is stored, not the caller's object, and a null argument throws.
            // Unlike SetReferenceDTMEntity2, no UpdateDTM call follows, so the target keeps its
            // old elevations until the next update.
            if (VerticalOffset1 == null)
                AddEntry ((uint) ReferenceTag.VerticalOffset1, verticalOffset.ShallowCopy ());
            else
                ReplaceEntry ((uint) ReferenceTag.VerticalOffset1, VerticalOffset1, verticalOffset.ShallowCopy ());
        }

        public void SetVerticalOffset2 (DeltaZEntry verticalOffset)
        {
            if (VerticalOffset2 == null)
                AddEntry ((uint) ReferenceTag.VerticalOffset2, verticalOffset.ShallowCopy ());
            else
                ReplaceEntry ((uint) ReferenceTag.VerticalOffset2, VerticalOffset2, verticalOffset.ShallowCopy ());
        }

    #endregion

    #region Construction

        /// <summary>
        /// Construct the target DTM entity of the rule as a Bentley.TerrainModelNET.DTM object
        /// </summary>
        /// <returns>
        /// The output Bentley.TerrainModelNET.DTM object or null. No new
        /// object is created if the result is null.
        /// </returns>
        protected override DTM ConstructTarget ()
        {
            // Missing entities end construction quietly, with no object status added.
            if (ReferenceDTMEntity == null || ReferenceDTMEntity2 == null || TargetDTMEntity == null)
                return null;

            DTM dtm1 = ReferenceDTMEntity.DTM;
            DTM dtm2 = ReferenceDTMEntity2.DTM;

            // Both terrains must be valid and already triangulated; otherwise a clearable error
            // with code 100 is recorded and no target is built.
            if (ReferenceDTMEntity.State != State.Valid || ReferenceDTMEntity2.State != State.Valid ||
                dtm1 == null || dtm2 == null ||
                dtm1.GetDtmState () != DtmState.Tin || dtm2.GetDtmState () != DtmState.Tin)
            {
                AddObjectStatus ("TERRAINMODEL", ObjectStatusCategory.ObjectStatusCategoryType.Error, 100, "DTMEntityByDeltaDTMRule", StringLocalizer.Instance.GetLocalizedString ("DeltaReferenceTerrainInvalid"), StringLocalizer.Instance.GetLocalizedString ("DeltaReferenceTerrainInvalidDescr")).IsClearable = true;
                return null;
            }

            DTM output = null;
            // With more than one source, the delta is appended to the DTM returned by
            // RollbackTargetDTM instead of replacing it.
            if (CurrentNumberOfSources > 1)
                output = RollbackTargetDTM ();

            CheckTriangulationParams (dtm1);
            CheckTriangulationParams (dtm2);

            bool disposeDtm1 = false;
            bool disposeDtm2 = false;
            // A missing or zero offset uses the reference DTM directly. A non-zero one, say 1.5,
            // shifts a clone, so the referenced terrain is left unchanged. The flags mark only
            // clones for disposal.
            if (VerticalOffset1 != null && VerticalOffset1.Value != 0.0)
            {
                dtm1 = dtm1.Clone ();
                dtm1.OffsetDeltaElevation (VerticalOffset1.Value);
                disposeDtm1 = true;
            }
            if (VerticalOffset2 != null && VerticalOffset2.Value != 0.0)
            {
                dtm2 = dtm2.Clone ();
                dtm2.OffsetDeltaElevation (VerticalOffset2.Value);
                disposeDtm2 = true;
            }

            // The offset clones are disposed once the delta exists, since they are needed only as
            // its inputs.
            DTM delta = dtm1.Delta (dtm2);
            if (disposeDtm1)
                dtm1.Dispose ();
            if (disposeDtm2)
                dtm2.Dispose ();

            if (delta != null)
            {
                // Tags every feature of the delta with this rule's UserTag and converts loose
                // points into point features under the same tag.
                CivilDTM.SetUserTagForAllFeatures (delta, UserTag);
                CivilDTM.ConvertPointsToPointFeatures (delta, UserTag, 1000);
                if (output != null)
                {
                    // Append copies the delta into output, so the delta is disposed afterwards.
                    // Without an existing output, the delta itself becomes the result.
                    output.Append (delta);
                    delta.Dispose ();
                }
                else
                    output = delta;

                // Triangulates only when the combined terrain is not already in the Tin state.
                if (output.GetDtmState () != DtmState.Tin)
                    TriangulateDTM (output);
            }
            else
            {
                // A null delta records a clearable error with code 200, and no target is returned.
                AddObjectStatus ("TERRAINMODEL", ObjectStatusCategory.ObjectStatusCategoryType.Error, 200, "DTMEntityByDeltaDTMRule", StringLocalizer.Instance.GetLocalizedString ("UnExpectedDeltaError"), StringLocalizer.Instance.GetLocalizedString ("UnExpectedDeltaErrorDescr")).IsClearable = true;
                return null;
            }

            return output;
        }

    #endregion
    }
}
