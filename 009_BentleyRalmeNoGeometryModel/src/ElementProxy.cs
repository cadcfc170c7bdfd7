using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.Logging;
using Bentley.ECSystem.Logging;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;

using Bentley.GeometryNET;

using Bentley.RalmeNo.Formatting.UnitAndValues;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class ElementProxy : Objects.IClonableForDeepCopy, IDisposable
    {
        private static ILogger s_log = LoggerManager.CreateLogger("Bentley.RalmeNo.Geometry.ElementProxy");
        protected bool m_isPersistent; // Indicates status persistent or in-memory
        protected bool m_disposed;

        protected abstract Object GetCloneForDeepCopy();

        /// <summary>	Default constructor
        /// 			m_isPersistent initialized to false for all derived types</summary>
        protected ElementProxy()
        {
            m_isPersistent = false;
        }

        /// <summary>	Constructor</summary>
        /// <param name="isPersistent">		True to set ElementProxy m_isPersistent value </param>
        protected ElementProxy( Boolean isPersistent )
        {
            m_isPersistent = isPersistent;
        }

        /// <summary>	Logger for ElementProxy initialized at class definition above.</summary>
        /// <value>	The log.</value>
        protected static ILogger Log
        {
            get { return s_log; }
        }

        /// <summary>	Indicates if ElementProxy is persistent or in-memory.  Default is false
        /// 			constructor defined with boolean parm persistent to override false default.</summary>
        /// <value>	true if this instance is persistent, false if not.</value>
        public Boolean IsPersistent
        {
            get { return m_isPersistent; }
        }

        /// <summary>	Indicates whether the proxied element has changed.  The base
        /// 			implementation always reports a change.</summary>
        /// <returns>	true if the element has changed, false if not.</returns>
        public virtual bool HasChanged()
        {
            return true;
        }

        #region IClonableForDeepCopy
        /// <summary>
        /// Explicit implementation keeps the interface member off the public surface, so callers
        /// reach the copy only through IClonableForDeepCopy while each derived type supplies it
        /// through the protected abstract method.
        /// </summary>
        Object IClonableForDeepCopy.GetCloneForDeepCopy()
        {
            return GetCloneForDeepCopy();
        }
        #endregion

        #region IDisposable

        /// <summary>	Releases the resources used by ElementProxy object. </summary>
        /// <remarks>	Follows GC pattern for .net IDisposable object</remarks>
        public void Dispose( )
        {
            Dispose( true );
            // Dispose has already run with disposing true, so the finalizer is suppressed and will
            // not call Dispose a second time with disposing false.
            GC.SuppressFinalize( this );
        }

        /// <summary>	Releases the resources used by ElementProxy. </summary>
        /// <remarks>	Follows GC pattern for .net IDisposable object</remarks>
        /// <param name="disposing">	True to dispose </param>
        protected virtual void Dispose( Boolean disposing )
        {
            // Repeated calls are no-ops, because the flag is set only once and never cleared.
            if ( !m_disposed )
            {
                m_disposed = true;
            }
        }

        /// <summary>	Clean up resources used by ElementProxy </summary>
        /// <remarks>	Called by the garbage collector when Dispose was not called</remarks>
        ~ElementProxy( )
        {
            // Runs on the finalizer thread; disposing false tells overrides that other managed
            // objects they reference may already have been finalized.
            Dispose( false );
        }
        #endregion
    }  // public abstract class ElementProxy
}  // namespace Bentley.RalmeNo.GeometryModel
