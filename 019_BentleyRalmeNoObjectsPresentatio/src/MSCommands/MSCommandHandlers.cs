using Bentley.EC.Persistence.Operations;
using System;
using System.Runtime.CompilerServices;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects.Data;
using Bentley.DgnPlatformNET;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.DgnPlatform;

namespace Bentley.RalmeNo.Objects.Presentation.MSCommands
{
    /// <summary>
    /// CommandHandler is the base class for command handlers. Command handlers are needed to handle 
    /// requested CifObject operations sent from AECI. Because commands are executed after the 
    /// element selection and the element manipulation, command handlers must implement the actual
    /// command.
    /// A command handler must define a constructor that accepts a single argument of type IObjectSpace. 
    /// This constructor is used to create a command handler for a given CifObject.
    /// <para>
    /// See also the help topic 'Command Handlers' in the RalmeNo Developer Guide.
    /// </para>
    /// </summary>
    public abstract class CommandHandler : IDisposable
    {
        private IObjectSpace m_objectSpace;
        private bool m_objectSpaceDisposed;

        /// <summary>
        /// Every handler starts the object space in transient mode. Cleanup later either persists
        /// or releases the transients and disposes the object space.
        /// </summary>
        protected CommandHandler(IObjectSpace objectSpace)
        {
            m_objectSpace = objectSpace;
            m_objectSpace.StartTransientMode();
        }

        /// <summary>
        /// Dispose and the finalizer always release the transients; only a successful Do persists
        /// them.
        /// </summary>
        void IDisposable.Dispose()
        {
            GC.SuppressFinalize(this);
            CleanUpInternal(false);
        }

        ~CommandHandler()
        {
            CleanUpInternal(false);
        }

        protected IObjectSpace ObjectSpace
        {
            // Returns null once cleanup has run, so calling Do a second time on the same handler
            // throws NullReferenceException.
            get { return m_objectSpaceDisposed ? null : m_objectSpace; }
        }

        protected void CleanUp()
        {
            CleanUpInternal(false);
        }

        private void CleanUpInternal(bool persitTransients)
        {
            if (null != m_objectSpace && !m_objectSpaceDisposed)
            {
                if (persitTransients)
                {
                    m_objectSpace.PersistTransients();
                }
                else
                {
                    m_objectSpace.ReleaseTransients();
                }
                m_objectSpace.Dispose();
                m_objectSpaceDisposed = true;
                m_objectSpace = null;
            }
        }

        /// <summary>
        /// Runs the delegate inside a dynamic transaction. On success the changes are merged and
        /// the transients persisted. On failure, or when the transaction state reports Error, the
        /// changes are dropped and the transients released. The object space is disposed in either
        /// case.
        /// </summary>
        internal bool Do(DoDelegate d)
        {
            bool ok = false;
            try
            {
                ObjectSpace.StartDynamicTransaction();
                ok = d() && null != ObjectSpace;
                if (ok)
                {
                    // A delegate that returns true is still treated as failed when the transaction
                    // ends in Error; the message shown for that case is the circular-reference
                    // error.
                    ok = ObjectSpace.CurrentTransactionState.Status != TransactionStatus.Error;
                    if (!ok)
                    {
                        NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("TrimExtendCircularRefError"));
                    }
                }
            }
            finally
            {
                if (!ok)
                {
                    ObjectSpace?.EndDynamicTransaction();
                }
                else
                {
                    ObjectSpace.EndDynamicTransactionAndMergeChanges();
                }
            }
            // Not reached if the delegate throws. The exception propagates, and cleanup is left to
            // Dispose or the finalizer.
            CleanUpInternal(ok);
            return ok;
        }

        protected virtual bool CheckPointValidity(ProjectMode projectMode, IButtonEvent point)
        {
            // With projection off, a point is accepted only from a top or isometric view; any
            // other view rotation rejects the command.
            if (ProjectMode.Off == projectMode &&
                point.CursorViewport.ViewRotation != ViewRotationType.Top &&
                point.CursorViewport.ViewRotation != ViewRotationType.Isometric)
            {
                return false;
            }
            return true;
        }

        internal delegate bool DoDelegate();
    }

    /// <summary>
    /// Command that removes a portion of an element. 
    /// </summary>
    public abstract class PartialDeleteCommandHandler : CommandHandler
    {
        protected PartialDeleteCommandHandler(IObjectSpace objectSpace) : base(objectSpace)
        {
        }

        private void ExitCommandAndCleanupCache()
        {
            ObjectSpace.ClearAll();
            TransactionManagerExtension.RollbackCurrentTransaction();
        }

        private bool ManagedBooleanCallBack(Func<bool> method, bool exitCommandAndCleanupCaches, bool retValue, string message = "", [CallerMemberName] string memberName = "", [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
        {
            // If the callback fails, the command is exited and the caches are cleared, which also
            // rolls back the current transaction, and false is returned.
            return ExceptionManager.Instance.ManagedCallBackWithNativeHandler(
                method,
                delegate ()
                {
                    if (exitCommandAndCleanupCaches)
                        ExitCommandAndCleanupCache();
                },
                retValue, message, memberName);
        }

        /// <summary>
        /// Called after the element has been selected and the action has completed. 
        /// </summary>
        /// <param name="endPoint">The position where the element was hit to complete the action</param>
        /// <remarks>
        /// <para>
        /// Implementations of <see cref="Finish"/> should define the functionality of the command.
        /// </para>
        /// <para>
        /// If the operations executed by <see cref="Finish"/> fails, you can call
        /// <see cref="CommandHandler.CleanUp"/> to abort the operation.
        /// </para>
        /// </remarks>
        public bool Finish(IButtonEvent endPoint)
        {
            return ManagedBooleanCallBack(
                () => Do(() => DoFinish(endPoint)),
                true,
                false);
        }

        public abstract bool ElementSelected(IButtonEvent startPoint);

        public abstract bool Dynamics(IButtonEvent point);

        public abstract bool DoFinish(IButtonEvent endPoint);

        public abstract void Quit();
    }

    /// <summary>
    /// Command to extend or trim an element.
    /// </summary>
    public abstract class ExtendOrTrimCommandHandler : CommandHandler
    {
        protected ExtendOrTrimCommandHandler(IObjectSpace objectSpace)
            : base(objectSpace)
        {
        }

        public bool DoExtendOrTrim(IObjectAgenda edges, IButtonEvent startPoint, IButtonEvent endPoint, IExtendOrTrimCommandParameters parameters)
        {
            if (!CheckPointValidity(parameters.ProjectMode, startPoint) ||
                !CheckPointValidity(parameters.ProjectMode, endPoint))
            {
                return false;
            }
            return Do(delegate { return DoFinish(edges, startPoint, endPoint, parameters); });
        }

        public bool DoExtendOrTrim(IObjectAgenda edges, IButtonEvent point, IExtendOrTrimCommandParameters parameters)
        {
            if (!CheckPointValidity(parameters.ProjectMode, point))
            {
                return false;
            }
            return Do(delegate { return DoFinish(edges, point, parameters); });
        }

        public abstract bool DoFinish(IObjectAgenda edges, IButtonEvent startPoint, IButtonEvent endPoint,
            IExtendOrTrimCommandParameters parameters);

        public abstract bool DoFinish(IObjectAgenda edges, IButtonEvent point, IExtendOrTrimCommandParameters parameters);
    }

    /// <summary>
    /// Command to extend or shorten an element to a point or another element.
    /// <para/>
    /// See also the help topic 'Command Handlers' in the RalmeNo Developer Guide.
    /// </summary>
    public abstract class ToElementCommandHandler : CommandHandler
    {
        protected ToElementCommandHandler(IObjectSpace objectSpace)
            : base(objectSpace)
        {
        }

        public bool DoToElement(IObjectAgenda edges, IButtonEvent startPoint, IButtonEvent endPoint, IToElementCommandParameters parameters)
        {
            if (!CheckPointValidity(parameters.ProjectMode, startPoint) ||
                !CheckPointValidity(parameters.ProjectMode, endPoint))
            {
                return false;
            }
            return Do(() => DoFinish(edges, startPoint, endPoint, parameters));
        }

        public bool DoToElement(IObjectAgenda edges, IButtonEvent point, IToElementCommandParameters parameters)
        {
            if (!CheckPointValidity(parameters.ProjectMode, point))
            {
                return false;
            }
            return Do(() => DoFinish(edges, point, parameters));
        }

        public abstract bool DoFinish(IObjectAgenda edges, IButtonEvent startPoint, IButtonEvent endPoint, IToElementCommandParameters parameters);

        public abstract bool DoFinish(IObjectAgenda edges, IButtonEvent point, IToElementCommandParameters parameters);
    }

    /// <summary>
    /// Command that inserts a stationing point on an element.
    /// </summary>
    public abstract class BreakCommandHandler : CommandHandler
    {
        protected BreakCommandHandler(IObjectSpace objectSpace)
            : base(objectSpace)
        {
        }

        public bool DoBreak(IButtonEvent point)
        {
            return Do(() => DoFinish(point));
        }

        public bool DoBreak(IObjectAgenda edges)
        {
            return Do(() => DoFinish(edges));
        }

        public abstract bool DoFinish(IButtonEvent point);

        public abstract bool DoFinish(IObjectAgenda edges);
    }

    public abstract class  LengthenCommandHandler : CommandHandler
    {
        protected LengthenCommandHandler(IObjectSpace objectSpace) : base(objectSpace)
        {
        }

        public bool Finish(IButtonEvent endPoint, ILengthenCommandParameters param)
        {
            return Do(()=>DoFinish(endPoint, param));
        }

        public abstract bool ElementSelected(IButtonEvent startPoint, ILengthenCommandParameters param);

        public abstract bool Dynamics(IButtonEvent point, ILengthenCommandParameters param);

        public abstract bool DoFinish(IButtonEvent endPoint, ILengthenCommandParameters param);

        public abstract void Quit();
    }
    
    /// <summary>
    /// Command handler called before an objects being dropped
    /// </summary>
    public abstract class DropCommandHandler : CommandHandler
    {
        /// <summary>Enumerates possible outcomes of command</summary>
        protected enum PreActionStatusExtended
        {
            /// <summary>Operation successful</summary>
            OK,
            /// <summary>Drop blocked, transients released</summary>
            BlockWithoutPersist,
            /// <summary>Drop blocked, transients persisted</summary>
            BlockWithPersist,
            /// <summary>Drop to plain element, transients released</summary>
            DropToPlainMS,
            /// <summary>Drop to plain element, transients persisted</summary>
            DropToPlainMSWithPersist,
            /// <summary>Normal drop</summary>
            NormalDrop
        };

        private PreActionStatusExtended m_preActionStatusExtended;

        protected abstract PreActionStatusExtended DoFinish();

        /// <param name="objectSpace">Object space of the object</param>
        protected DropCommandHandler(IObjectSpace objectSpace)
            : base(objectSpace)
        {
        }

        private PreActionStatusExtended DoFinishInternal()
        {
            m_preActionStatusExtended = DoFinish();
            return m_preActionStatusExtended;
        }

        /// <summary>
        /// This method is called to create a new element.
        /// </summary>
        public PreActionStatus DropElement()
        {
            // Persisting is tied to the two "WithPersist" outcomes only. Do returns false for
            // every other status, so the transients are released, even for OK and NormalDrop.
            Do(() =>
            {
                PreActionStatusExtended status = DoFinishInternal();
                return status == PreActionStatusExtended.BlockWithPersist ||
                       status == PreActionStatusExtended.DropToPlainMSWithPersist;
            });

            // Reads the status stored by DoFinishInternal. If DoFinish threw, the exception leaves
            // before this point.
            switch (m_preActionStatusExtended)
            {
                case PreActionStatusExtended.BlockWithoutPersist:
                case PreActionStatusExtended.BlockWithPersist:
                    return PreActionStatus.Block;

                case PreActionStatusExtended.DropToPlainMS:
                case PreActionStatusExtended.DropToPlainMSWithPersist:
                    return PreActionStatus.DropToPlainMS;

                case PreActionStatusExtended.NormalDrop:
                    return PreActionStatus.NormalDrop;

                default:
                    // OK maps here, through the default branch.
                    return PreActionStatus.OK;
            }
        }
    }

    /// <summary>
    /// Command to remove a vertex from a civil element. This command is always associated with a linear element
    /// </summary>
    public abstract class DeleteVertexCommandHandler : CommandHandler
    {
        protected DeleteVertexCommandHandler(IObjectSpace objectSpace) : base(objectSpace)
        {
        }

        public bool DeleteVertex(IButtonEvent point)
        {
            return Do(() => DoFinish(point));
        }

        public abstract bool ElementSelected(DPoint3d point);

        public abstract bool DoFinish(IButtonEvent point);
    }

    /// <summary>
    /// Command to add a vertex on a civil element. This command is always associated with a linear element
    /// </summary>
    public abstract class InsertVertexCommandHandler : CommandHandler
    {
        protected InsertVertexCommandHandler(IObjectSpace objectSpace) : base(objectSpace)
        {
        }

        public bool Finish(IButtonEvent newPoint)
        {
            return Do(()=>DoFinish(newPoint));
        }

        public abstract bool ElementSelected(IButtonEvent point);

        public abstract bool ElementSelected(DPoint3d point);

        public abstract bool Dynamics(IButtonEvent newPoint);

        public abstract bool DoFinish(IButtonEvent newPoint);

        public abstract void Quit();
    }

    /// <summary>
    /// Command handler for the apply intersection to element command.
    /// </summary>
    public abstract class ToIntersectionCommandHandler : CommandHandler
    {
        protected ToIntersectionCommandHandler(IObjectSpace objectSpace)
            : base(objectSpace)
        {
        }

        public bool DoToIntersection(IObjectAgenda edges, IButtonEvent ev1, IButtonEvent ev2, IToIntersectionCommandParameters parameters)
        {
            if (!CheckPointValidity(parameters.ProjectMode, ev1) ||
                !CheckPointValidity(parameters.ProjectMode, ev2))
            {
                return false;
            }
            return Do(()=>DoFinish(edges, ev1, ev2, parameters));
        }

        public abstract bool DoFinish(IObjectAgenda edges, IButtonEvent ev1, IButtonEvent ev2, IToIntersectionCommandParameters parameters);
    }

    /// <summary>
    /// The implementation to apply edit terrain operation on the specific terrain
    /// </summary>
    public abstract class DTMEditCommandHandler : CommandHandler
    {
        protected DTMEditCommandHandler(IObjectSpace objectSpace)
          : base(objectSpace)
        { }

        /// <summary>
        /// Determines whether the terrain can be edited.
        /// </summary>
        public abstract bool IsTerrainEditable();
    }
}
