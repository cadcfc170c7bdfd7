using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
/// <summary>
/// Internal use, a helper class that merges the error handling behavoir in DTMEntityRule class in the calling code base.
/// </summary>
    internal class DTMEntityRuleErrorAdapter : DTMEntityErrorAdapter
        {
        private DTMEntityRule m_rule;

        private DTMEntityRuleErrorAdapter()
            {            }

        /// <summary>
        /// Internal constructor can only be called within GeometryModel.
        /// </summary>
        /// <param name="rule"></param>
        public DTMEntityRuleErrorAdapter(DTMEntityRule rule)
            {
            m_rule = rule;
            }

        /// <summary>
        /// Add a new Geometric ObjectStatus attached to the DTMEntityRule class, the DTMEntityRule will trigger the changes 
        /// in the DTMEntity, make the corresponding Error happens in DTMEntity level.
        /// </summary>
        /// <param name="applicationId"> The application id uniquely identify the source that genrerated the error.</param>
        /// <param name="errorType"> The error type.</param>
        /// <param name="errorTag"> The error tag you will want to identify this error type.</param>
        /// <param name="objectName"> The error object name.</param>
        /// <param name="shortMessage"> The short message, usually short line error descriptions.</param>
        /// <param name="longMessage"> The expanded description of the error.</param>
        /// <param name="spriteLocation"> The location of the sprite defined in the grpahcial element.</param>
        /// <param name="geometricSpace"> The geometricSpace the new ObjectStatus will be added to.</param>
        /// <returns></returns>
        public override ObjectStatus AddGeometricObjectStatus(string applicationId, Model.ObjectStatusCategory.ObjectStatusCategoryType errorType, uint errorTag, string objectName, string shortMessage, string longMessage, DPoint3d spriteLocation, GeometricSpace geometricSpace)
            {
            return m_rule.AddGeometricObjectStatusMessage(applicationId, errorType, errorTag, objectName, shortMessage, longMessage, spriteLocation, geometricSpace);
            }

        /// <summary>
        /// Add a new Non-Geometric ObjectStatus attached to the DTMEntityRule class, the DTMEntityRule will trigger the changes 
        /// in the DTMEntity, make the corresponding Error happens in DTMEntity level.
        /// </summary>
        /// <param name="applicationId"> The application id uniquely identify the source that genrerated the error.</param>
        /// <param name="errorType"> The error type.</param>
        /// <param name="errorTag"> The error tag you will want to identify this error type.</param>
        /// <param name="objectName"> The error object name.</param>
        /// <param name="shortMessage"> The short message, usually short line error descriptions.</param>
        /// <param name="longMessage"> The expanded description of the error.</param>
        /// <returns></returns>
        public override ObjectStatus AddObjectStatus(string applicationId, Model.ObjectStatusCategory.ObjectStatusCategoryType errorType, uint errorTag, string objectName, string shortMessage, string longMessage)
            {
            return m_rule.AddObjectStatusMessage(applicationId, errorType, errorTag, objectName, shortMessage, longMessage);
            }

        /// <summary>
        /// Add a previous ObjectStatus with a given tag to the DTMEntityRule class, the DTMEntityRule will trigger the changes 
        /// in the DTMEntity, make the corresponding Error happens in DTMEntity level.
        /// </summary>
        /// <param name="tag"> The error tag you will want to identify this error type.</param>
        /// <param name="objectStatus">The objectStatus to be added to the DTMEntityRule</param>
        public override void AddObjectStatus(uint tag, ObjectStatus objectStatus)
            {
            m_rule.AddObjectStatusInternal(tag, objectStatus);
            }

        /// <summary>
        /// Get previous ObjectStatus with the given tag, return null if not found.
        /// </summary>
        /// <param name="tag">The error tag you will want to identify this error type.</param>
        /// <returns></returns>
        public override ObjectStatus GetObjectStatus(uint tag)
            {
            return m_rule.GetObjectStatus(tag);
            }

        /// <summary>
        /// Remove previous ObjectStatus with the given tag, the GeometryModel will be affected.
        /// </summary>
        /// <param name="tag">The error tag you will want to identify this error type.</param>
        /// <param name="objectSpace"> The error object space the ObjectStatus associated with.</param>
        public override void RemoveObjectStatus(uint tag, IObjectTracker objectSpace)
            {
            // Nothing happens when no status has this tag. Otherwise the status is detached from
            // the rule and then deleted and persisted through the tracker, so objectSpace must not
            // be null.
            ObjectStatus status = m_rule.GetObjectStatus(tag);
            if (status != null)
                {
                m_rule.RemoveObjectStatus(tag);
                objectSpace.MarkForDeletion(status);
                objectSpace.PersistChanges(status);
                }
            }
        }
}
