using System.Linq;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Structs;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.TerrainModel;
namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Defines a rule to construct a DTM target element from positive offset.
    /// The target element will be recreated every time one of the reference <see cref="BaseLinEnt3dRule"/>s
    /// is changed in such a way that the resulted target element is changed.
    /// </summary>
    public class DTMEntityByDeltaPlaneRule : BaseDTMEntityDeltaRule
    {
        #region Constructors

        /// <summary>
        /// Protected default constructor
        /// </summary>
        protected DTMEntityByDeltaPlaneRule() : base()
        {
        }

        /// <summary>
        /// Factory constructor for restoring from XML
        /// </summary>
        internal static DTMEntityByDeltaPlaneRule Create()
        {
            return new DTMEntityByDeltaPlaneRule();
        }

        /// <summary>
        /// Constructor by Civil Model and Reference DTM entity
        /// </summary>
        public DTMEntityByDeltaPlaneRule(CivilModel civilModel, DTMEntity referenceDTMEntity, OptionEntry<DeltaOption> deltaOption, SignedDistanceEntry plane, IDTMEntityFactory factory)
            : base(civilModel,referenceDTMEntity,deltaOption)
        {
            // The plane entry is added before the target is created, because UpdateDTM reads it
            // during construction.
            AddEntry((uint)ReferenceTag.Plane, plane);

            // The target starts as an empty terrain that is registered with this rule as a source,
            // then filled by the first update.
            SetTargetDTMEntity(factory.CreateDTMEntity(new Bentley.TerrainModelNET.DTM()));
            TargetDTMEntity.AddSource(this);
            UpdateDTM(null);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Plane entry
        /// </summary>
        public SignedDistanceEntry Plane { get { return GetEntry((uint)ReferenceTag.Plane) as SignedDistanceEntry; } }
        #endregion
        #region Rule overriden members
        /// <summary>
        /// Checks the integrity of the rule
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (Plane == null)
                report.AddLog(true, this, " : Missing ReferenceDTMEntity2.");
        }

        #endregion

        #region public methods

        /// <summary>
        /// Sets the plane entry.
        /// </summary>
        public void SetPlane(SignedDistanceEntry plane)
        {
            Entry oldPlane = GetEntry((uint)ReferenceTag.Plane);

            if (oldPlane == null)
            {
                // A shallow copy is stored, so the caller's entry is not tied to the rule.
                AddEntry((uint)ReferenceTag.Plane, plane.ShallowCopy());
                return;
            }

            ReplaceEntry((uint)ReferenceTag.Plane, oldPlane, plane.ShallowCopy());
        }

        #endregion

        #region level 3 constructs
        /// <summary>
        /// Constructs the contained target element according to the input arguments and the rule contract.
        /// </summary>
        /// <returns>The linear element representing the rule target.</returns>
        protected override TerrainModelNET.DTM ConstructTarget()
        {
            if (ReferenceDTMEntity == null || TargetDTMEntity == null)
            {
                return null;
            }

            Bentley.TerrainModelNET.DTM reference = ReferenceDTMEntity.DTM;

            // The reference must be valid and already triangulated; otherwise an error status that
            // can be cleared is recorded and no terrain is built.
            if (ReferenceDTMEntity.State != State.Valid || reference == null || reference.GetDtmState() != Bentley.TerrainModelNET.DtmState.Tin)
            {
                AddObjectStatus("TERRAINMODEL", ObjectStatusCategory.ObjectStatusCategoryType.Error, (uint)ErrorTags.ReferencedTerrainInInvalidState, "DTMEntityByDeltaDTMRule",
                    StringLocalizer.Instance.GetLocalizedString("DeltaReferenceTerrainInvalid"), StringLocalizer.Instance.GetLocalizedString("DeltaReferenceTerrainInvalidDescr")).IsClearable = true;
                
                return null;
            }

            // Zero triangulation tolerances on the reference are set to 0.0001 before the offset
            // is taken.
            CheckTriangulationParams(reference); 
            
            Bentley.TerrainModelNET.DTM composite = null;
            
            // With other sources on the same target, their features are kept through rollback and
            // the offset terrain is appended to them.
            if(CurrentNumberOfSources > 1)
            {
                composite = RollbackTargetDTM();
            }

            // With no plane entry the offset is 0, which gives a copy of the reference at the same
            // height.
            double deltaElevation = 0.0;
            if(Plane != null)
            {
                deltaElevation = Plane.Value;
            }
            // Every point is raised by the signed value; for example, with -0.5 a point at 102.0
            // ends at 101.5.
            Bentley.TerrainModelNET.DTM constr = reference.DeltaElevation(deltaElevation);
            if (constr != null)
            {
                // The features are tagged with this rule's tag so that a later rollback can tell
                // which ones this source added.
                CivilDTM.SetUserTagForAllFeatures(constr, UserTag);
                CivilDTM.ConvertPointsToPointFeatures(constr, UserTag, 1000);

                if (composite != null)
                {
                    // Once appended, the temporary terrain is no longer needed and is disposed; in
                    // the single-source case it is itself returned and must stay alive.
                    composite.Append(constr);
                    constr.Dispose();
                }
                else
                {
                    composite = constr;
                }

                // Appending can leave the result untriangulated, so it is triangulated again only
                // when needed.
                if (composite.GetDtmState() != Bentley.TerrainModelNET.DtmState.Tin)
                {
                    TriangulateDTM(composite);
                }

                return composite;
            }
            else
            {
                AddObjectStatus("TERRAINMODEL", ObjectStatusCategory.ObjectStatusCategoryType.Error, (uint)ErrorTags.UnExpectedDeltaError, "DTMEntityByDeltaDTMRule",
                       StringLocalizer.Instance.GetLocalizedString("UnExpectedDeltaError"), StringLocalizer.Instance.GetLocalizedString("UnExpectedDeltaErrorDescr")).IsClearable = true;
            }

            return null;
        }
        #endregion
        /// <summary>
        /// The value 5 keeps the plane entry's tag apart from the reference tag 1 used in the base
        /// class.
        /// </summary>
        internal enum ReferenceTag { Plane = 5 };
    }
}
