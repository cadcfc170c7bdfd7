using System;

using Bentley.RalmeNo.Model;
using Bentley.TerrainModelNET;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model.Data;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Implement methods for DTM report command
    /// </summary>
    public abstract class DTMEntityReportHelper
    {
        /// <summary>
        /// Delete the feature point
        /// </summary>
        /// <param name="feature">The feature instance</param>
        /// <param name="pointFeatureLocation">The point feature location</param>
        /// <param name="objectSpace">Object space</param>
        /// <param name="reason">Reason for failure</param>
        /// <returns></returns>
        public abstract bool DeleteFeature(DTMFeature feature, DPoint3d pointFeatureLocation, IObjectTracker objectSpace,
                                    out DTMEntityReportReasonForFailure reason);

        /// <summary>
        /// Adjust the point to a new Z level
        /// </summary>
        /// <param name="feature">The feature instance</param>
        /// <param name="pointLocation">The feature point location</param>
        /// <param name="newZLevel">New Z level</param>
        /// <param name="objectSpace">Object space</param>
        /// <param name="reason">Reason for failure</param>
        /// <returns></returns>
        public abstract bool AdjustFeaturePoint(DTMFeature feature, DPoint3d pointLocation, double newZLevel,
                                     IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason);

        /// <summary>
        /// Remove the point from the feature
        /// </summary>
        /// <param name="feature">The feature instance</param>
        /// <param name="dtmLevel">DTM Level</param>
        /// <param name="pointLocation">Point location</param>
        /// <param name="objectSpace">Object space</param>
        /// <param name="reason">Reason for failure</param>
        /// <returns>bool value</returns>
        public abstract bool RemoveFeaturePoint(DTMFeature feature, double dtmLevel, DPoint3d pointLocation, IObjectTracker objectSpace, 
                                    out DTMEntityReportReasonForFailure reason);


        ///<summary>
        /// Returns a localized error message givien a failure reason
        ///</summary>
        ///<param name="reason">DTMEntityReportReasonForFailure</param>
        ///<returns>string</returns>
        public static string GetErrorMessage(DTMEntityReportReasonForFailure reason)
        {
            // Each known reason maps to its own localized string; any value that none of these
            // tests matches, including InvalidElementGeometry, gets the invalid geometry message.
            if (reason == DTMEntityReportReasonForFailure.None)
                return StringLocalizer.Instance.GetLocalizedString("None");
            else if (reason == DTMEntityReportReasonForFailure.CannotFindElementInRule)
                return StringLocalizer.Instance.GetLocalizedString("CannotFindElementCorrespondingToTerrainFeature");
            else if (reason == DTMEntityReportReasonForFailure.DefinedProfileOnElement)
                return StringLocalizer.Instance.GetLocalizedString("ProfileIsDefinedOnElementAjustmentCannotBeMade");
            else if (reason == DTMEntityReportReasonForFailure.CannotAdjustPlanGeometry)
                return StringLocalizer.Instance.GetLocalizedString("CannotAdjustPlanGeometry");
            else // DTMEntityReportReasonForFailure.InvalidElementGeometry
                return StringLocalizer.Instance.GetLocalizedString("InvalidElementGeometryAdjustmentCannotBeMade");
        }

    }
}
