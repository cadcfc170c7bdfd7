/*
 * Supplies a DTM source whose feature list and manual-edit permission come from two static
 * delegates installed by outside code through write-only setters; when a delegate is unset, it
 * returns an empty feature list and disallows editing. Updating the target first makes sure the
 * model's 3D space exists and persists it, then runs the DTM check. Each instance creates its
 * survey report helper lazily and reuses it, and the transaction start and end calls go through
 * that helper.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
    public sealed class DTMEntitySurveySource : DTMEntitySource, IDTMSourceExternalManaged
    {
        #region Work delegates
        public delegate IEnumerable<DTMExportFeatureInfo> GetFeatureInfoDelegate(DTMEntity dtmEntity);
        public delegate bool GetEditableStateDelegate();

        #endregion

        #region Work fields
        /// <summary>
        /// Static, so one delegate serves every instance; it stays null until
        /// SetFeatureInfoRetrieval is assigned.
        /// </summary>
        private static GetFeatureInfoDelegate s_dGetFeatureInfo = null;
        private static GetEditableStateDelegate s_dGetEditableState = null;
        /// <summary>
        /// Null until the first GetDTMEntityReportHelper call creates it; after that the same
        /// helper is returned.
        /// </summary>
        private DTMEntitySurveyReportHelper m_surveyReportHelper;
        #endregion

        #region private constructors
        private DTMEntitySurveySource()
        {
        }
        internal static DTMEntitySurveySource Create()
        {
            return new DTMEntitySurveySource();
        }
        #endregion

        #region public constructors
        public DTMEntitySurveySource(CivilModel civModel, DTMEntity targetDTMEntity, IObjectTracker objectSpace)
            : base(civModel, targetDTMEntity, null)
        {

        }
        #endregion

        #region public properties
        public static GetFeatureInfoDelegate SetFeatureInfoRetrieval { set { s_dGetFeatureInfo = value; } }
        public static GetEditableStateDelegate SetEditableStateRoutine { set { s_dGetEditableState = value; } }
        #endregion

        #region overrides
        public override string SourceName => StringLocalizer.Instance.GetLocalizedString("SurveySource");
        public override string IconName => "Civil_DTM_CriteriaSet";

        public override void Delete(IObjectSpace objectSpace)
        {
        }
        public override bool UpdateTarget(IObjectSpace objectSpace)
        {
            GeometricSpace geometricSpace = null;

            // With a null object space, creating and persisting the 3D space is skipped, but
            // CheckDTM still runs.
            if (null != objectSpace)
            {
                // Force persistence of threeD space before using it
                GeometricModel geometryModel = CivilModel.GetDataSetModel<GeometricModel>();
                // Changes are persisted only when this call reports that it had to create the 3D
                // space.
                if (geometryModel.CreateThreeDSpaceIfNotExist())
                {
                    objectSpace.PersistChanges(geometryModel);
                }
            }

            CheckDTM(geometricSpace, objectSpace);

            return true;
        }
        #endregion

        public override DTMFeatureUserTagRange UserTagRange => DTMFeatureUserTagRange.DTMFeaturesFromSurvey;

        public override IEnumerable<DTMExportFeatureInfo> GetFeatureInfo()
        {
            if (s_dGetFeatureInfo != null)
                return s_dGetFeatureInfo(TargetDTMEntity);
            else
                return new List<DTMExportFeatureInfo>();
        }
        public override bool DisableConflictResolution => false;

        public bool ContainsFeature(long userTag)
        {
            // The range is half-open: the lower bound is the numeric value of UserTagRange and is
            // included, while 20000000 is excluded, so 19999999 matches and 20000000 does not.
            return (userTag >= (long)UserTagRange && userTag < 20000000L);
        }

        public void StartTransaction()
        {
            (GetDTMEntityReportHelper() as DTMEntitySurveyReportHelper).BeginTransaction();
        }

        public void EndTransaction()
        {
            (GetDTMEntityReportHelper() as DTMEntitySurveyReportHelper).EndTransaction();
        }
        public override DTMEntityReportHelper GetDTMEntityReportHelper()
        {
            if (m_surveyReportHelper == null)
                m_surveyReportHelper = new DTMEntitySurveyReportHelper(this);

            return m_surveyReportHelper;
        }

        /// <summary>
        /// Evaluated on each read, so changing the installed routine affects existing instances
        /// too.
        /// </summary>
        public override bool AllowManualEdit => s_dGetEditableState != null ?
            s_dGetEditableState() : false;
    }
}
