/*
 * Keeps registered handlers for model objects and runs agenda operations, such as delete, over
 * sets of object keys. A host first calls DoModifyAgendaEntries, which creates the current
 * AgendaOperationController. That controller isolates an object space and lets the registered
 * agenda handlers expand the agenda. OnStartAgendaOperation then opens bulk mode, and
 * OnEndAgendaOperation persists and releases the space. Delete handlers are found by going from a
 * key to its object, then to the object's exact runtime type, its HandlerBucket and finally its
 * DeleteHandler. DoManagedDeletion and DoDeleteAgendaOperation run a whole delete in the caller's
 * object space instead.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects.Infrastructure.Z;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo;
using Bentley.RalmeNo.SubHandler;
using Bentley.RalmeNo.Objects.Infrastructure.Agenda;
using Bentley.RalmeNo.Objects.Extension;
namespace Bentley.RalmeNo.Objects.DataAccess
{
    /// <summary>
    /// One shared instance holds the type-to-handler map, the agenda handlers and at most one
    /// pending agenda operation; all of them live in instance fields.
    /// </summary>
    public class ModelEntityHandlerManager
    {
        /// <summary>
        /// Created on first access to Instance. Reset clears only the agenda handlers of this
        /// instance and never replaces it.
        /// </summary>
        private static ModelEntityHandlerManager s_instance;

        public static ModelEntityHandlerManager Instance
        {
            get
            {
                if (s_instance == null)
                {
                    s_instance = new ModelEntityHandlerManager();
                }

                return s_instance;
            }
        }

        /// <summary>
        /// Holds the state of one agenda operation. The constructor expands the agenda at once, so
        /// the entry list is final before any start or end call.
        /// </summary>
        class AgendaOperationController
        {
            /// <summary>
            /// True when the controller made its own isolated copy of the space and so must dispose
            /// it in OnEndAgendaOperation.
            /// </summary>
            private bool m_ownObjectSpace;
            private AgendaOperation m_opType;
            private AgendaModify m_modify;
            protected IObjectSpace ObjectSpace { get; private set; }
            protected ModelEntityHandlerManager Parent { get; private set; }
            protected IObjectSet Agenda { get; private set; }

            public AgendaOperationController(
                ModelEntityHandlerManager parent,
                IObjectSpace objectSpace,
                bool owned,
                IObjectSet agenda,
                AgendaOperation opType,
                AgendaModify modify)
            {
                m_ownObjectSpace = owned;

                // An owned operation works in an isolated copy of the given space. An unowned one
                // uses the caller's space directly and leaves its lifetime to the caller.
                if (m_ownObjectSpace)
                {
                    ObjectSpace = objectSpace.GetIsolated();
                }
                else
                {
                    ObjectSpace = objectSpace;
                }

                m_opType = opType;
                m_modify = modify;
                Parent = parent;
                Agenda = agenda;

                // Expansion has to run after every field is set, because the handlers receive
                // Agenda and ObjectSpace.
                ModifyAgendaEntries();
            }

            private bool ModifyAgendaEntries()
            {
                // First pass: each agenda handler registered for this operation type may replace
                // entries before dependents are gathered.
                foreach (AgendaHandler handler in Parent.m_agendaHandlers)
                {
                    if ((handler.AgendaOperation == m_opType))
                    {
                        handler.ReplaceEntries(Agenda, ObjectSpace);
                    }
                }

                // Repeats full AddDependents passes until one pass leaves the entry count
                // unchanged. For example, counts of 3, then 5, then 5 stop after the third pass.
                // The loop looks only at the count, so a pass that removes and adds the same
                // number of entries also ends it.
                int lastCount = Agenda.Count;
                do
                {
                    foreach (AgendaHandler handler in Parent.m_agendaHandlers)
                    {
                        if ((handler.AgendaOperation == m_opType))
                        {
                            handler.AddDependents(Agenda, ObjectSpace);
                        }
                    }

                    if (lastCount == Agenda.Count)
                        break;

                    lastCount = Agenda.Count;
                } while (true);

                // Final pass: ModifyAgenda runs only once the dependents have settled, and it
                // receives the modify mode given at construction.
                foreach (AgendaHandler handler in Parent.m_agendaHandlers)
                {
                    if ((handler.AgendaOperation == m_opType))
                    {
                        handler.ModifyAgenda(Agenda, ObjectSpace, m_modify);
                    }
                }

                return false;
            }

            /// <summary>
            /// ObjectSpace is null after OnEndAgendaOperation, so a start call after the end does
            /// nothing.
            /// </summary>
            public void OnStartAgendaOperation()
            {
                if (ObjectSpace != null)
                    ObjectSpace.StartBulkMode();
            }
            /// <summary>
            /// The bulk changes are persisted before an owned copy is disposed, so the work done in
            /// the isolated space is written before the space goes away. Nulling the space makes
            /// any later start or end call a no-op.
            /// </summary>
            public void OnEndAgendaOperation()
            {
                if (ObjectSpace != null)
                {
                    ObjectSpace.PersistBulk();
                    if (m_ownObjectSpace)
                    {
                        ObjectSpace.Dispose();
                    }
                }

                ObjectSpace = null;
            }
            /// <summary>
            /// Resolves handlers in this operation's space with its operation type and modify mode,
            /// so they work on the same copy as the agenda.
            /// </summary>
            public IDeleteHandler GetDeleteManipulator(ObjectKey objectKey)
            {
                return Parent.GetDeleteManipulator(
                    ObjectSpace, objectKey, m_opType, m_modify);
            }
        };

        /// <summary>
        /// Runs one synchronous delete over keys supplied by the caller, in the caller's space
        /// (owned is false, so the space is not disposed). The base constructor has already let the
        /// Delete agenda handlers replace entries and add dependents.
        /// </summary>
        class DeleteAgendaHolder : AgendaOperationController
        {
            /// <summary>
            /// Static because it runs inside the base-constructor argument list, before the
            /// instance exists.
            /// </summary>
            private static IObjectSet GetAgenda(IEnumerable<ObjectKey> objects)
            {
                IObjectSet agenda = RepositoryConnectionManager.Instance.GetManager().GetNewObjectSet();
                foreach (ObjectKey key in objects)
                {
                    agenda.Insert(key);
                }
                return agenda;
            }

            public DeleteAgendaHolder(
                ModelEntityHandlerManager parent,
                IObjectSpace objectSpace,
                IEnumerable<ObjectKey> objects)
                : base(parent, objectSpace, false, GetAgenda(objects), AgendaOperation.Delete, AgendaModify.Orig)
            {
            }

            public void Process()
            {
                OnStartAgendaOperation();

                // Every manipulator is resolved before any delete starts, so each lookup sees its
                // object still present. deletes[i] always lines up with agenda entry i.
                IDeleteHandler[] deletes = new IDeleteHandler[Agenda.Count];
                for (int i = 0; i < Agenda.Count; i++)
                {
                    deletes[i] = GetDeleteManipulator(Agenda.GetEntry(i));
                }
                for (int i = 0; i < Agenda.Count; i++)
                {
                    ObjectKey key = Agenda.GetEntry(i);
                    IDeleteHandler del = deletes[i];
                    if (del != null)
                    {
                        // OnInitialize was already called while the handler was resolved; it runs
                        // again here with the Delete settings, and its result is not checked.
                        del.OnInitialize(ObjectSpace, AgendaOperation.Delete, AgendaModify.Orig);
                        string cantAcceptReason;
                        // An object is deleted only if the handler accepts it and OnPreDelete asks
                        // for the default action. Because of the short-circuit, OnPreDelete is not
                        // called for a rejected object.
                        if (del.AcceptObject(key, out cantAcceptReason, Agenda)
                            && del.OnPreDelete(key) == OnPreDeleteStatus.DoDefaultAction)
                        {
                            del.OnDelete(key);
                        }
                    }
                }

                // CleanEndOperation runs for every resolved handler, including those that rejected
                // their object, and before the bulk changes are persisted.
                for (int i = 0; i < deletes.Length; i++)
                {
                    if (deletes[i] != null)
                    {
                        deletes[i].CleanEndOperation();
                    }
                }

                OnEndAgendaOperation();
            }
        };

        /// <summary>
        /// Set by DoModifyAgendaEntries and cleared only by OnEndAgendaOperation; GetDeleteHandler
        /// uses it to choose its object space.
        /// </summary>
        AgendaOperationController m_currentAgendaOperation = null;
        /// <summary>
        /// While true, further OnStartAgendaOperation calls are ignored until OnEndAgendaOperation
        /// resets it.
        /// </summary>
        bool m_inGroupAgendaOp = false;

        /// <summary>
        /// Runs method through the ExceptionManager callback, which is handed retValue as the
        /// fallback return value.
        /// </summary>
        internal T ManagedCallback<T>(Func<T> method, T retValue)
        {
            var engine = ExceptionManager.Instance;
            return engine.ManagedCallBack(delegate { return method(); }, retValue: retValue);
        }

        internal void ManagedVoidCallback(VoidDelegate method)
        {
            var engine = ExceptionManager.Instance;
            engine.ManagedVoidCallBack(delegate { method(); });
        }

        /// <summary>
        /// In DWG mode nothing is created. If an operation is already pending, the call is ignored,
        /// so the later agenda is never expanded. The method returns false on every path.
        /// </summary>
        public bool DoModifyAgendaEntries(IObjectSet agenda, AgendaOperation opType, AgendaModify modify)
        {
            return ManagedCallback(delegate
            {
                if (RepositoryConnectionManager.Instance.GetManager().IsDWGMode)
                    return false;
                if (m_currentAgendaOperation == null)
                {
                    // owned is true, so the operation expands and works in an isolated copy of the
                    // active space, which it disposes at the end.
                    m_currentAgendaOperation = new AgendaOperationController(this, ActiveRepositoryConnection.Instance.ObjectSpace, true, agenda, opType, modify);
                }
                
                return false;
            }, false);
        }

        /// <summary>
        /// Checks only the single key: it must have an initialized delete handler that accepts it
        /// with no agenda. Only then does the full delete operation run, and its dependents may
        /// still be added. True means the operation ran, not that OnDelete was reached.
        /// </summary>
        public bool DoManagedDeletion(IObjectSpace objectSpace, ObjectKey objKey, out string cantAcceptReason)
        {
            IDeleteHandler manipulator = GetDeleteManipulator(objectSpace, objKey, AgendaOperation.Delete, AgendaModify.Orig);
            if (manipulator == null)
            {
                cantAcceptReason = "No Delete Manipulator";
                return false;
            }

            // cantAcceptReason is whatever AcceptObject reports.
            if (!manipulator.AcceptObject(objKey, out cantAcceptReason, null))
            {
                return false;
            }

            List<ObjectKey> objects = new List<ObjectKey>();
            objects.Add(objKey);

            DoDeleteAgendaOperation(objectSpace, objects);
            return true;
        }

        /// <summary>
        /// Runs the whole lifecycle at once, from expansion through bulk start, deletes and
        /// persist. It never touches m_currentAgendaOperation.
        /// </summary>
        public void DoDeleteAgendaOperation(IObjectSpace objectSpace, IEnumerable<ObjectKey> objects)
        {
            DeleteAgendaHolder holder = new DeleteAgendaHolder(this, objectSpace, objects);
            holder.Process();
        }

        /// <summary>
        /// When isGroupOperation is true, the first start opens bulk mode and sets the group flag,
        /// and later starts return early until the end call. With no pending controller, only the
        /// flag is set.
        /// </summary>
        public void OnStartAgendaOperation(
            IObjectSet agenda,
            AgendaOperation opType,
            AgendaModify modify,
            bool isGroupOperation)
        {
            ManagedVoidCallback(delegate
            {
                if (RepositoryConnectionManager.Instance.GetManager().IsDWGMode)
                    return;
                if (m_inGroupAgendaOp)
                    return;

                if (m_currentAgendaOperation != null)
                {
                    m_currentAgendaOperation.OnStartAgendaOperation();
                }

                if (isGroupOperation)
                {
                    m_inGroupAgendaOp = true;
                }
            });

        }

        /// <summary>
        /// Finishes and drops any pending controller. The group flag is reset even when there was
        /// no controller, but not in DWG mode.
        /// </summary>
        public void OnEndAgendaOperation()
        {
            ManagedVoidCallback(delegate
            {
                if (RepositoryConnectionManager.Instance.GetManager().IsDWGMode)
                    return;
                if (m_currentAgendaOperation != null)
                {
                    m_currentAgendaOperation.OnEndAgendaOperation();
                    m_currentAgendaOperation = null;
                }
                m_inGroupAgendaOp = false;
            });
        }

        /// <summary>
        /// Returns null when there is no space, which GetDeleteManipulator treats as "no handler".
        /// </summary>
        private object GetObjectFromObjectKey(IObjectSpace objectSpace, ObjectKey ecKey)
        {
            if (objectSpace == null)
                return null;
            return objectSpace.GetObject(ecKey);
        }

        /// <summary>
        /// Lookup uses the exact type key, so base types are never searched. A missing type returns
        /// null unless createIfDoesNotExist is set; then a bucket with a null main handler is
        /// added. A null type returns null, or throws when creation is requested.
        /// </summary>
        private HandlerBucket GetHandlerBucket(Type objType, bool createIfDoesNotExist)
        {
            if (objType != null)
            {
                if (m_handlers.ContainsKey(objType))
                {
                    return m_handlers[objType];
                }
                else if (createIfDoesNotExist)
                {
                    HandlerBucket bucket = new HandlerBucket(null);
                    m_handlers.Add(objType, bucket);
                    return bucket;
                }
            }
            else if (createIfDoesNotExist)
            {
                throw new ArgumentOutOfRangeException("objType");
            }

            return null;
        }

        /// <summary>
        /// obj must not be null. A subclass of a registered type finds nothing unless the subclass
        /// itself was registered.
        /// </summary>
        private ModelEntityHandler GetObjectHandler(object obj)
        {
            HandlerBucket handler = GetHandlerBucket(obj.GetType(), false);
            if (handler != null)
            {
                return handler.GetObjectHandler(obj);
            }

            return null;
        }

        public bool HasDeleteHandler(object obj)
        {
            ModelEntityHandler handler = GetObjectHandler(obj);
            return (handler != null && handler.DeleteHandler != null);
        }

        /// <summary>
        /// Registering again for a type replaces its bucket with a fresh one, so sub-handlers added
        /// to the old bucket are dropped.
        /// </summary>
        public void RegisterHandler(Type objectType, ModelEntityHandler handler)
        {
            if (m_handlers.ContainsKey(objectType))
            {
                m_handlers.Remove(objectType);
            }
            m_handlers.Add(objectType, new HandlerBucket(handler));
        }

        /// <summary>
        /// Ignored when no bucket exists for the type, so RegisterHandler has to run first.
        /// </summary>
        public void RegisterSubHandler(
            Type domainClass,
            ISubModelEntityHandler handler)
        {
            HandlerBucket handlerBucket = GetHandlerBucket(domainClass, false);
            if (handlerBucket != null)
            {
                handlerBucket.AddSubHandler(handler);
            }          
        }

        public void RegisterAgendaHandler(AgendaHandler handler)
        {
            m_agendaHandlers.Add(handler);
        }

        /// <summary>
        /// Clears only the agenda handlers. Type handlers and any pending operation stay in place.
        /// </summary>
        public static void Reset()
        {
            if (s_instance != null)
            {
                s_instance.ResetInstance();
            }
        }

        private void ResetInstance()
        {
            m_agendaHandlers.Clear();
        }

        /// <summary>
        /// Keyed by exact CLR type; filled by RegisterHandler and read through GetHandlerBucket.
        /// </summary>
        private Dictionary<Type, HandlerBucket> m_handlers = new Dictionary<Type, HandlerBucket>();
        /// <summary>
        /// Iterated in registration order by every controller pass; only the handlers whose
        /// AgendaOperation matches take part.
        /// </summary>
        private IList<AgendaHandler> m_agendaHandlers = new List<AgendaHandler>();

        /// <summary>
        /// Goes from key to object, then to handler, then to delete handler, then calls
        /// OnInitialize. It returns null at the first missing step or when OnInitialize returns
        /// false.
        /// </summary>
        private IDeleteHandler GetDeleteManipulator(IObjectSpace objectSpace, ObjectKey ecKey, AgendaOperation opType, AgendaModify modify)
        {
            object obj = GetObjectFromObjectKey(objectSpace, ecKey);
            if (obj == null)
            {
                return null;
            }

            ModelEntityHandler handler = GetObjectHandler(obj);
            if (handler != null)
            {
                IDeleteHandler deleteHandler = handler.DeleteHandler;

                if (deleteHandler != null)
                {
                    if (deleteHandler.OnInitialize(objectSpace, opType, modify))
                    {
                        return deleteHandler;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// During a pending operation, the handler works in that operation's space.
        /// </summary>
        public IDeleteHandler GetDeleteHandler(ObjectKey ecKey, AgendaOperation opType, AgendaModify modify)
        {
            return ManagedCallback(delegate
            {
                if (null != m_currentAgendaOperation)
                {
                    return m_currentAgendaOperation.GetDeleteManipulator(ecKey);
                }

                if (ActiveRepositoryConnection.Instance.ObjectSpace == null)
                    return null;

                // Outside an operation, every call takes a new isolated copy of the active space.
                // A handler found keeps the copy to work in; otherwise it is disposed here.
                IObjectSpace objectSpace = ActiveRepositoryConnection.Instance.ObjectSpace.GetIsolated();
                IDeleteHandler deleteHandler = GetDeleteManipulator(objectSpace, ecKey, opType, modify);
                if (deleteHandler == null)
                    objectSpace.Dispose();
                return deleteHandler;
            }, null);
        }

    }
}
