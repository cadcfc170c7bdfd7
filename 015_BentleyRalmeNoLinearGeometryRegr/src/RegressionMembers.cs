// The other halves of the regression elements: their native release and the perturbation and fix counts, read
// natively.
using System;

namespace Bentley.RalmeNo.LinearGeometry.Regression
{
    public partial class EndElement
    {
        private unsafe void DisposeInternal()
        {
            // Copying the pointer and nulling the field before the release means a second call
            // finds null and skips it, so each native element is released at most once.
            var native = m_native;
            m_native = null;
            if (native != null)
                Module1.ReleaseElement(native);
            // Keeps this object reachable until the native call is done, so it cannot be finalized
            // while its pointer is in use.
            GC.KeepAlive(this);
        }
    }

    public partial class FirstElement
    {
        /// <summary>
        /// Explicit interface member, reached only through an IPerturbQuery reference; each read
        /// asks the native side again.
        /// </summary>
        ulong IPerturbQuery.Count
        {
            get { return _GetNumPerturbs(); }
        }

        private unsafe ulong _GetNumPerturbs()
        {
            var count = Module1.GetNumPerturbs(m_native);
            GC.KeepAlive(this);
            return count;
        }

        private unsafe void DisposeInternal()
        {
            var native = m_native;
            m_native = null;
            if (native != null)
                Module1.ReleaseElement(native);
            GC.KeepAlive(this);
        }
    }

    public sealed partial class MidElement
    {
        unsafe ulong IPerturbQuery.Count
        {
            get
            {
                var count = Module1.GetNumPerturbs(m_native);
                GC.KeepAlive(this);
                return count;
            }
        }

        /// <summary>
        /// MidElement implements both IPerturbQuery and IFixesQuery, whose members are both named
        /// Count, so each is explicit and a caller casts to the interface to pick the perturbation
        /// or the fix count.
        /// </summary>
        unsafe ulong IFixesQuery.Count
        {
            get
            {
                var count = Module1.GetNumFixes(m_native);
                GC.KeepAlive(this);
                return count;
            }
        }

        private unsafe void DisposeInternal()
        {
            var native = m_native;
            m_native = null;
            if (native != null)
                Module1.ReleaseElement(native);
            GC.KeepAlive(this);
        }
    }
}
