/*
 * Forwards every survey DTM edit to one static delegate that is injected from outside through
 * SetSolveReportByFeature, passing the DTMEntitySurveySource given at construction, the operation
 * kind and an untyped parameter list. The three feature edits pack their arguments into that list,
 * and BeginTransaction and EndTransaction send no list at all. The delegate is shared by every
 * instance, so it has to be set before any call. Until it is set, each operation returns false
 * with InvalidGeometryType.
 */
using System;
using System.Collections.Generic;

using Bentley.Exceptions;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.GMInternal;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Formatting;

using Bentley.RalmeNo.Geometry;
using CifGeom = Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.DataNonInt;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// DTM Support functions
    /// </summary>
    public class DTMEntitySurveyReportHelper : DTMEntityReportHelper
    {
        /// <summary>
        /// Delegate to support dependency injection between .Net and C++.
        /// </summary>
        /// <param name="dtmEntitySource"></param>
        /// <param name="solveType"></param>
        /// <param name="parameters"></param>
        /// <param name="reason"></param>
        /// <returns></returns>
        public delegate bool SolveReportByFeature(DTMEntitySurveySource dtmEntitySource,
            DTMEntitySurveyReportHelper.DTMEntitySurveyReportHelperOperationsEnum solveType,
            List<Object> parameters, out DTMEntityReportReasonForFailure reason);

        /// <summary>
        /// The supported operations by our survey process for the DTM.
        /// </summary>
        public enum  DTMEntitySurveyReportHelperOperationsEnum
        {
            /// <summary>
            /// BeginTransaction and EndTransaction are sent with a null parameter list, and their
            /// outcome is discarded by the callers in this class.
            /// </summary>
            BeginTransaction,
            EndTransaction,
            AdjustFeaturePoint,
            DeleteFeature,
            RemoveFeaturePoint,
        }

        public DTMEntitySurveyReportHelper(DTMEntitySurveySource source)
        {
            m_source = source;
        }

        public override bool AdjustFeaturePoint(DTMFeature feature, DPoint3d pointLocation,
            double newZLevel, IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            // The list order is feature, location, then Z level, and the injected delegate
            // receives exactly this list; objectSpace is not passed on.
            List<object> parameters = new List<object>();
            parameters.Add(feature);
            parameters.Add(pointLocation);
            parameters.Add(newZLevel);
            return SolveReportByFeatureInternal(DTMEntitySurveyReportHelperOperationsEnum.AdjustFeaturePoint,
                parameters, out reason);
        }

        public override bool DeleteFeature(DTMFeature feature, DPoint3d pointFeatureLocation,
            IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            // Only the feature and its picked location are sent, so the list has two items, not
            // three.
            List<object> parameters = new List<object>();
            parameters.Add(feature);
            parameters.Add(pointFeatureLocation);
            return SolveReportByFeatureInternal(DTMEntitySurveyReportHelperOperationsEnum.DeleteFeature,
                parameters, out reason);
        }

        public override bool RemoveFeaturePoint(DTMFeature feature, double dtmLevel,
            DPoint3d pointLocation, IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            // The list order is feature, location, level, which differs from the method's own
            // parameter order (level before location) but matches the layout AdjustFeaturePoint
            // uses.
            List<object> parameters = new List<object>();
            parameters.Add(feature);
            parameters.Add(pointLocation);
            parameters.Add(dtmLevel);
            return SolveReportByFeatureInternal(DTMEntitySurveyReportHelperOperationsEnum.RemoveFeaturePoint,
                parameters, out reason);
        }

        public void BeginTransaction()
        {
            // Both the reason and the returned flag are dropped, so a failed call, or a missing
            // delegate, is silent here.
            DTMEntityReportReasonForFailure dummy;
            SolveReportByFeatureInternal(DTMEntitySurveyReportHelperOperationsEnum.BeginTransaction,
                null, out dummy);
        }

        public void EndTransaction()
        {
            DTMEntityReportReasonForFailure dummy;
            SolveReportByFeatureInternal(DTMEntitySurveyReportHelperOperationsEnum.EndTransaction,
                null, out dummy);
        }

        /// <summary>
        /// This setter is write-only and static, so assigning it replaces the handler for every
        /// instance; assigning null brings back the fallback failure path.
        /// </summary>
        public static SolveReportByFeature SetSolveReportByFeature
        {
            set
            {
                s_dSolveReportByFeatureDelegate = value;
            }
        }

        private bool SolveReportByFeatureInternal(DTMEntitySurveyReportHelperOperationsEnum solveType,
            List<object> parameters, out DTMEntityReportReasonForFailure reason)
        {
            // With no delegate, the code reaches the lines below and reports InvalidGeometryType
            // for every operation, including the transaction calls.
            if (s_dSolveReportByFeatureDelegate != null)
                return s_dSolveReportByFeatureDelegate(m_source,
                    solveType, parameters, out reason);

            reason = DTMEntityReportReasonForFailure.InvalidGeometryType;
            return false;
        }

        private static SolveReportByFeature s_dSolveReportByFeatureDelegate = null;
        DTMEntitySurveySource m_source;
    }
}
