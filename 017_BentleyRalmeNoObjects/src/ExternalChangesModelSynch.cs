namespace Bentley.RalmeNo.Objects
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// ExternalChangeEven argument to Notify Change
    /// </summary>
    public class ExternalChangeEvenArgs
    {
        /// <summary>
        /// OriginalObjectSpace Property
        /// </summary>
        public IObjectSpace OriginalObjectSpace { get; private set; }

        /// <summary>
        /// ModifiedObjectSpace Property
        /// </summary>
        public IObjectSpace ModifiedObjectSpace { get; private set; }

        /// <summary>
        /// ChangedObjectKey Property
        /// </summary>
        public ObjectKey ChangedObjectKey { get; private set; }

        /// <summary>
        /// ExternalChange Property
        /// </summary>
        public ExternalChange ExternalChange { get; private set; }

        /// <summary>
        /// Handled Property
        /// </summary>
        public bool Handled { get; set; }

        /// <summary>
        /// Action Property
        /// </summary>
        public ExternalChangeAction Action { get; set; }

        /// <summary>
        /// Handled and Action start as their defaults (false and the first enum value). Listeners
        /// set them to steer the caller.
        /// </summary>
        internal ExternalChangeEvenArgs(IObjectSpace originalObjectSpace, IObjectSpace modifiedObjectSpace, ObjectKey changedObjectKey, ExternalChange externalChange)
        {
            this.OriginalObjectSpace = originalObjectSpace;
            this.ModifiedObjectSpace = modifiedObjectSpace;
            this.ChangedObjectKey = changedObjectKey;
            this.ExternalChange = externalChange;
        }
    }

    /// <summary>
    /// External Change Listener Class
    /// </summary>
    public abstract class ExternalChangeListener
    {
        /// <summary>
        /// Notify Changes
        /// </summary>
        /// <param name="changeArgs">Change Arguements such as Original Object Sapce, Modified object space, Change External Change and SynchConflictResolution</param>
        /// <returns>Returns when notification is complete</returns>
        public virtual bool NotifyChange(ExternalChangeEvenArgs changeArgs)
        {
            // The base listener does nothing. The return value is ignored by the manager, which
            // looks only at Handled and Action.
            return true;
        }
    }

    /// <summary>
    /// External Change Listener Manager
    /// </summary>
    public class ExternalChangeListenerManager
    {
        // instance
        private static ExternalChangeListenerManager s_changeListenerManager;
        private Dictionary<Type, ExternalChangeListenerBucket> m_listenerDictionary = new Dictionary<Type, ExternalChangeListenerBucket>();

        /// <summary>
        /// Private Property Instance
        /// </summary>
        public static ExternalChangeListenerManager Instance
        {
            get
            {
                // Lazy creation is not locked, so two threads reaching this at once could each
                // create a separate manager.
                if (s_changeListenerManager == null)
                {
                    s_changeListenerManager = new ExternalChangeListenerManager();
                }

                return s_changeListenerManager;
            }
        }

        /// <summary>
        /// Register Domain and External Change Listener Manager
        /// </summary>
        /// <param name="domainClass">Class type</param>
        /// <param name="listener">External Change Listener</param>
        public void RegisterListener(Type domainClass, ExternalChangeListener listener)
        {
            // Registration is keyed by exact Type. Registering the same listener twice for one
            // type has no effect, because the bucket is a HashSet.
            if (m_listenerDictionary.ContainsKey(domainClass))
            {
                m_listenerDictionary[domainClass].AddListener(listener);
            }
            else
            {
                m_listenerDictionary.Add(domainClass, new ExternalChangeListenerBucket(listener));
            }
        }

        /// <summary>
        /// Call Listener foe External Chnage Class
        /// </summary>
        /// <param name="domainClass">Class Type</param>
        /// <param name="changeArgs">Changed args</param>
        internal void CallListeners(Type domainClass, ExternalChangeEvenArgs changeArgs)
        {
            ExternalChangeListenerBucket bucket;
            // A type with no registered listeners is silently ignored.
            if (m_listenerDictionary.TryGetValue(domainClass, out bucket))
            {
                bucket.CallListeners(changeArgs);
            }
        }

        #region privates

        private class ExternalChangeListenerBucket
        {
            /// <summary>
            /// HashSet order is unspecified, so which listener gets to set Handled first is not
            /// fixed.
            /// </summary>
            private readonly HashSet<ExternalChangeListener> m_Listeners = new HashSet<ExternalChangeListener>();

            internal ExternalChangeListenerBucket(ExternalChangeListener listener)
            {
                m_Listeners.Add(listener);
            }

            internal void AddListener(ExternalChangeListener listener)
            {
                m_Listeners.Add(listener);
            }

            internal void CallListeners(ExternalChangeEvenArgs changeArgs)
            {
                foreach (ExternalChangeListener listener in m_Listeners)
                {
                    listener.NotifyChange(changeArgs);
                    // The first listener that sets Handled stops the remaining listeners in this
                    // bucket from being called.
                    if (changeArgs.Handled)
                    {
                        // if external change is handled, done. 
                        break;
                    }
                }
            }
        }

        #endregion
    }
}
