/*
 * Keeps a root object space together with an isolated copy of it, applies incoming repository
 * change events to the copy, and tells registered listeners which objects were deleted or
 * modified. ProcessChanges first works out a processing mode from the event aggregation, switches
 * the copy into transient mode when that mode is Resolved or ReferenceReload, applies the changes,
 * and then raises notifications. Deleted objects are reported first and modified ones second.
 * Deleted objects are detached from the copy only after both groups have been reported.
 * PersistChanges relies on the mode stored by the last ProcessChanges call, so it is meant to run
 * after it.
 */
namespace Bentley.RalmeNo.Objects
{
    using System;
    using System.Collections.Generic;

    using Bentley.RalmeNo.Objects.Engine;
    using Bentley.EC.Persistence;
    using Bentley.ECObjects.Instance;

    /// <summary>
    /// Synhronize Root Model Objects, Aggregate model objects with
    /// iModel
    /// Raise events based on external change listener
    /// </summary>
    internal class ExternalChangesModelSynchronizer : IDisposable
    {
        /// <summary>
        /// Gets root object space
        /// </summary>
        internal IObjectSpace RootObjectSpace { get; private set; }
        /// <summary>
        /// Gets synchobject space
        /// </summary>
        internal IObjectSpace SynchObjectSpace { get; private set; }

        /// <summary>
        /// Set on each ProcessChanges call and read through IsTransientMode, so later
        /// PersistChanges calls follow the mode of the most recent aggregation.
        /// </summary>
        private DependencyCycleInfo.ProcessingMode ProcessingMode { get; set; }

        internal ExternalChangesModelSynchronizer(Bentley.RalmeNo.Objects.Engine.MasterObjectSpace rootObjectSpace)
        {
            this.RootObjectSpace = rootObjectSpace;
            // Changes go into this isolated space and not into the root, which lets listeners
            // compare the root space (original) with the isolated one (modified).
            this.SynchObjectSpace = rootObjectSpace.GetIsolated();
        }

        /// <summary>
        /// Destructor
        /// </summary>
        ~ExternalChangesModelSynchronizer()
        {
            if (SynchObjectSpace != null)
            {
                SynchObjectSpace.Dispose();
            }
        }

        /// <summary>
        /// Processes the Changes
        /// </summary>
        /// <param name="eventAggregation">Passed from Change Event</param>
        internal void ProcessChanges(InstanceChangeEventAggregation eventAggregation)
        {
            // The mode has to be stored before the IsTransientMode check below, because that check
            // reads it.
            this.ProcessingMode = ((IsolatedObjectSpace)SynchObjectSpace).GetProcessingMode(eventAggregation);
            if (IsTransientMode)
            {
                SynchObjectSpace.StartTransientMode();
            }

            ((IsolatedObjectSpace)SynchObjectSpace).ProcessRepositoryChanges(eventAggregation);
            // Runs after the repository changes are applied, so the transient deleted and modified
            // sets it reads already reflect this aggregation.
            this.NotifyChanges();
        }

        /// <summary>
        /// Perisisting the changes
        /// </summary>
        public void PersistChanges()
        {
            if (IsTransientMode)
            {
                SynchObjectSpace.PersistTransients();
            }
        }

        /// <summary>
        /// Notify Chnages for External Changes
        /// </summary>
        private void NotifyChanges()
        {
            // Delete
            var externalChangesDeleted = new List<Object>();
            foreach (var ecInstance in ((ObjectSpace)SynchObjectSpace).GetTransientECInstances(ChangeSetElementState.Deleted))
            {
                ObjectKeyInternal key = new ObjectKeyInternal(ecInstance);
                // Deleted instances whose key is not persisting are skipped and are not reported
                // to any listener.
                if (key.IsPersisting)
                {
                    object changedObject = SynchObjectSpace.GetObject(key);                   
                    ExternalChangeEvenArgs changeArgs = new ExternalChangeEvenArgs(this.RootObjectSpace, this.SynchObjectSpace, key, ExternalChange.Deletion);
                    // Listeners are looked up by the exact runtime type of the object. If nothing
                    // is registered for that type, no listener is called.
                    ExternalChangeListenerManager.Instance.CallListeners(changedObject.GetType(), changeArgs);
                    externalChangesDeleted.Add(changedObject);
                }
            }

            // Modified
            var externalChangesConflicts = new List<Object>();
            foreach (var ecInstance in ((ObjectSpace)SynchObjectSpace).GetTransientECInstances(ChangeSetElementState.Modified))
            {
                ObjectKeyInternal key = new ObjectKeyInternal(ecInstance);

                object changedObject = SynchObjectSpace.GetObject(key);
                ExternalChangeEvenArgs changeArgs = new ExternalChangeEvenArgs(this.RootObjectSpace, this.SynchObjectSpace, key, ExternalChange.Modification);
                ExternalChangeListenerManager.Instance.CallListeners(changedObject.GetType(), changeArgs);

                if (changeArgs.Action == ExternalChangeAction.Reject)
                {
                    externalChangesConflicts.Add(changedObject);
                    throw new Exception("Not yet implemented");
                }
            }

            // Detaching waits until both loops have finished, so deleted objects stay attached
            // while the listeners for modified objects run.
            foreach (object deletedObject in externalChangesDeleted)
            {
                SynchObjectSpace.DetachTransientObject(deletedObject);
            }
        }

        #region IDisposable

        /// <summary>
        /// Public method Dispose
        /// </summary>
        public void Dispose()
        {
            if (SynchObjectSpace != null)
            {
                SynchObjectSpace.Dispose();
                // Clearing the field makes a second Dispose call, and the finalizer, skip
                // disposing again.
                SynchObjectSpace = null;
                RootObjectSpace = null;
            }
        }
        #endregion

        #region privates

        private bool IsTransientMode
        {
            get { return this.IsExternalModelSynch; }
        }

        private bool IsExternalModelSynch
        {
            get
            {
                // Only these two modes turn transient handling on; with any other mode
                // ProcessChanges does not start transient mode and PersistChanges does nothing.
                return (this.ProcessingMode == DependencyCycleInfo.ProcessingMode.Resolved || this.ProcessingMode == DependencyCycleInfo.ProcessingMode.ReferenceReload);
            }
        }

        #endregion
    } 
}
