/*
 * Adapts a native view-output pointer to the managed IViewOutput interface. Each method forwards
 * to a static native helper, passing the pointer that the constructor stored without checking it.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using System;

namespace Bentley.RalmeNo.Dgn
    {
    internal partial class MstnViewOutput : IViewOutput
        {
        private unsafe Bentley.DgnPlatform.IViewOutput* m_mstnViewOutput;
        public unsafe MstnViewOutput (Bentley.DgnPlatform.IViewOutput* mstnViewOutput)
            {
            m_mstnViewOutput = mstnViewOutput;
            }

        public virtual unsafe void EnableZTesting(bool yesNo)
            {
            NativeBentleyDgnPlatformNetQvIViewOutputMethods.EnableZTesting(m_mstnViewOutput,yesNo);
            // Keeps this wrapper reachable until the native call has returned, so it cannot be
            // collected mid-call.
            GC.KeepAlive(this);
            }

        public virtual unsafe IntPtr GetQvView()
            {
            // The native view pointer is wrapped in an IntPtr, giving callers an opaque handle.
            IntPtr s_retVal = new System.IntPtr((void*)NativeBentleyDgnPlatformNetQvIViewOutputMethods.GetQvView(m_mstnViewOutput));
            GC.KeepAlive(this);
            return s_retVal;
            }
        }
    }
