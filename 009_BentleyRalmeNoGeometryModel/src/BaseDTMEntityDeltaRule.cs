using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.TerrainModelNET;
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
    public abstract class BaseDTMEntityDeltaRule : DTMEntitySourceRule
    {
        #region Constructors

        /// <summary>
        /// Parameterless constructor used by derived rules when restoring; the reference terrain is
        /// expected to be added afterwards.
        /// </summary>
        internal BaseDTMEntityDeltaRule() : base() 
        {  
        }

        /// <summary>
        /// Constructor by Civil Model and Reference DTM
        /// </summary>
        public BaseDTMEntityDeltaRule(CivilModel civilModel, DTMEntity referenceDTM)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceDTMEntity, referenceDTM);
        }
        
        /// <summary>
        /// Constructor by Civil Model and Reference DTM
        /// </summary>
        public BaseDTMEntityDeltaRule(CivilModel civilModel, DTMEntity referenceDTM, OptionEntry<DeltaOption> deltaOption)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceDTMEntity, referenceDTM);
            m_deltaMethod = deltaOption;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Reference DTM Entity
        /// </summary>
        public DTMEntity ReferenceDTMEntity { get { return GetReferenceEntity<DTMEntity>((uint)ReferenceTag.ReferenceDTMEntity); } }

        /// <summary>
        /// Defaults to DTM-to-DTM when no option is supplied to the constructor.
        /// </summary>
        OptionEntry<DeltaOption> m_deltaMethod = new OptionEntry<DeltaOption>(DeltaOption.DTMToDTM);
        /// <summary>
        /// Delta Option (Plane or DTMToDTM)
        /// </summary>
        public OptionEntry<DeltaOption> DeltaMethod { get { return m_deltaMethod; } set { m_deltaMethod = value; } }

        #endregion
        #region Public Methods

        /// <summary>
        /// Sets the reference DTM
        /// </summary>
        public void SetReferenceDTMEntity(DTMEntity dtmEntity) 
        {
            // The old reference is passed so it can be swapped out, and the target terrain is then
            // rebuilt immediately.
            ReplaceReferenceEntity((uint)ReferenceTag.ReferenceDTMEntity, ReferenceDTMEntity, dtmEntity);

            UpdateDTM(null);
        }

        #endregion
        #region Rule overridden members

        /// <summary>
        /// Check to see if the ruel is supposed to participate in evaluation time point.
        /// </summary>
        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            // If the only changed object is this rule's own target terrain, evaluation is
            // rejected, so that updating the target does not trigger its own rebuild.
            if(TargetDTMEntity != null)
            {
                bool hasNewSources = false;
                List<object> affectedObjects = new List<object>();
                foreach(ObjectChangeInfo info in changeEvents)
                {
                    if(!affectedObjects.Contains(info.CLRObject))
                    {
                        affectedObjects.Add(info.CLRObject);
                    }

                    if(TargetDTMEntity == info.CLRObject)
                    {
                        hasNewSources = true;
                    }
                }

                if(hasNewSources && affectedObjects.Count == 1)
                {
                    return TargetEvaluationStatus.Rejected;
                }
            }

            // The source count read here is used later in construction to decide whether other
            // sources must be kept and merged.
            if(TargetDTMEntity != null)
                CurrentNumberOfSources = TargetDTMEntity.GetAllDTMEntitySources(objectSpace).Count;

            return TargetEvaluationStatus.Accepted;
        }

        /// <summary>
        /// Checks the integrity of the rule
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (ReferenceDTMEntity == null)
                report.AddLog(true, this, " : Missing ReferenceDTMEntity.");
        }
        #endregion

        #region Enums
        /// <summary>
        /// Delta Option Enum
        /// </summary>
        public enum DeltaOption
        {
            /// <summary>
            /// DTM to DTM
            /// </summary>
            DTMToDTM = 0,
            /// <summary>
            /// Plane
            /// </summary>
            Plane = 1
        }

        enum ReferenceTag { ReferenceDTMEntity = 1 };

        /// <summary>
        /// Error Tags
        /// </summary>
        protected enum ErrorTags
        {
            /// <summary>
            /// ReferencedTerrainInInvalidState
            /// </summary>
            ReferencedTerrainInInvalidState = 100,
            /// <summary>
            /// UnExpectedDeltaError
            /// </summary>
            UnExpectedDeltaError = 200
        }
        #endregion

        /// <summary>
        /// Features produced by this rule are tagged within the delta range, which lets them be
        /// told apart from features made by other sources.
        /// </summary>
        protected internal override DTMFeatureUserTagRange UserTagRange { get { return DTMFeatureUserTagRange.DTMFeaturesFromDelta; } }
        #region SourceRule members

        /// <summary>
        /// Gets the name of the rule in Civil Source UI
        /// </summary>
        public override string SourceName { get { return StringLocalizer.Instance.GetLocalizedString("DeltaTerrainSource"); } }

        /// <summary>
        /// Gets the icon name for the source.
        /// </summary>
        public override string IconName { get { return "Civil_DTM_Delta"; } }
        #endregion

        #region Protected helper methods
        /// <summary>
        /// Check the DTM triangulation and make sure the edge option is initialized
        /// </summary>
        protected void CheckTriangulationParams(Bentley.TerrainModelNET.DTM dtm)
        {
            double dist1, dist2;
            DTMEdgeOption opt;
            double max;
            dtm.GetTriangulationParameters(out dist1, out dist2, out opt, out max);
            bool changed = false;
            // A zero tolerance is replaced with 0.0001, and the terrain is triangulated again only
            // if something was changed; nonzero values are left untouched.
            if (dist1 == 0.0)
            {
                dist1 = 0.0001;
                changed = true;
            }
            if (dist2 == 0.0)
            {
                dist2 = 0.0001;
                changed = true;
            }

            if (changed)
            {
                dtm.SetTriangulationParameters(dist1, dist2, opt, max);
                dtm.Triangulate();
            }
        }
        #endregion
    }
}
