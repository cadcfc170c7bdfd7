/*
 * Implements a child object space that shares the master's Context and passes both the creation of
 * further isolated spaces and ClearAll back to the master. As a result, every isolated space
 * belongs to one flat set held by the master, and none is nested under another.
 */
using System;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.Exceptions;


namespace Bentley.RalmeNo.Objects.Engine
{
    class IsolatedObjectSpace : ObjectSpace, IObjectSpace, IObjectTracker, IDisposable
    {
        MasterObjectSpace m_masterObjectSpace;

        internal IsolatedObjectSpace(MasterObjectSpace masterObjectSpace, DataConnection dataConnection)
            : base(dataConnection)
        {
            m_masterObjectSpace = masterObjectSpace;
        }

        public override void Dispose()
        {
            // Releases its own state first; the master's DisposeIsolated then removes this space's
            // ID and throws if the ID is already gone, as on a second Dispose.
            InternalDispose();
            m_masterObjectSpace.DisposeIsolated(this);
        }

        internal override Context Context
        {
            get { return m_masterObjectSpace.Context; }
        }

        internal override MasterObjectSpace Master
        {
            get { return m_masterObjectSpace; }
        }

        public override IObjectSpace GetIsolated()
        {
            CheckDisposed();
            return m_masterObjectSpace.GetIsolated();
        }


        protected internal override void ClearAll()
        {
            CheckDisposed();
            m_masterObjectSpace.ClearAll();
        }
    }
}
