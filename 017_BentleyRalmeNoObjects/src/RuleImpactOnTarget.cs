using Bentley.EC.Persistence;

#pragma warning disable CS1591

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Describes the impact of a rule on a target object.
    /// </summary>
    public class RuleImpactOnTarget
        {
        #region Class members

        private object                  m_clrObject;
        private ModificationQualifiers  m_modificationQualifier;
        private ChangeSetElementState    m_action;
        private bool                    m_canBeReference;

        #endregion

        /// <summary>
        /// Constructing based on change information.
        /// </summary>
        /// <param name="action"></param>
        /// <param name="obj"></param>
        /// <param name="symbologyChange"></param>
        /// <param name="canBeReference"></param>
        public RuleImpactOnTarget ( ChangeSetElementState action, object obj, bool symbologyChange, bool canBeReference = false )
            {
            // The object is held by reference, so the change info sees later edits to it.
            m_clrObject = obj;
            m_action = action;
            // A symbology change is recorded as presentation; anything else is application data.
            if ( symbologyChange )
                m_modificationQualifier = ModificationQualifiers.Presentation;
            else
                m_modificationQualifier = ModificationQualifiers.ApplicationData;
            m_canBeReference = canBeReference;
            }

        /// <summary>
        /// Constructing based on change information, for a change of application data.
        /// </summary>
        public RuleImpactOnTarget ( ChangeSetElementState action, object obj )
            : this ( action, obj, false )
            {
            }

        public object       CLRObject       { get { return m_clrObject; } }
        public bool         IsOnPresentation { get { return m_modificationQualifier == ModificationQualifiers.Presentation; } }
        public bool         CanBeReference { get { return m_canBeReference; } }

        /// <summary>
        /// Return the change information of the rule impact.
        /// </summary>
        /// <param name="objectTracker"></param>
        /// <returns></returns>
        public ObjectChangeInfo GetChangeInfo ( IObjectTracker objectTracker )
            {
            // A new change info is built on every call, so two calls give two separate instances
            // that still compare equal.
            return new ObjectChangeInfo ( objectTracker, m_action, m_clrObject, this.IsOnPresentation );
            
            }
        }
}
