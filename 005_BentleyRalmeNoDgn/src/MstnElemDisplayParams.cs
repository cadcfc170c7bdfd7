using System;
using Bentley.RalmeNo.Graphics;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Dgn
    {
    /// <summary>
    /// Wraps a MicroStation ElemDisplayParams.
    /// </summary>
    /// <seealso cref="IElemDisplayParams"/>
    /// <seealso cref="IQvElemMatSymb"/>
    public partial class MstnElemDisplayParams : IElemDisplayParams
        {
        /// <summary>
        /// Pointer to the native display params. This wrapper does not own it, so the caller must
        /// keep the native struct alive while this object is used.
        /// </summary>
        private unsafe Bentley.DgnPlatform.ElemDisplayParams* m_params;
        /// <summary>
        /// Constructs an MstnElemDisplayParams instance from a pointer to the equivalent MicroStation struct
        /// </summary>
        /// <param name="params"></param>
        public unsafe MstnElemDisplayParams(Bentley.DgnPlatform.ElemDisplayParams* @params) 
            { 
            m_params = @params; 
            }

        /// <summary>
        /// Gets a non-const pointer to the underlying native object. No lifecycle is imparted.
        /// </summary>
        /// <returns></returns>
        virtual public unsafe Bentley.DgnPlatform.ElemDisplayParams* GetNativeR()
            {
            return m_params;
            }

        /// <summary>
        /// See <see cref="Bentley.DgnPlatformNET.Elements.ElemDisplayParams.ElemColorRGB"/>.
        /// </summary>
        public virtual unsafe bool UseElemColorRGB //!< true if the value in ElemColorRGB is valid.
            {
            get
                {
                bool s_retVal = NativeBentleyDgnPlatformNetElementsElemDisplayParams.get_UseElemColorRGB(m_params);
                // Keeps this wrapper reachable until the native call has returned. Every accessor
                // below does the same after its native call.
                GC.KeepAlive(this);
                return s_retVal;
                }
            }

        /// <summary>
        /// See <see cref="Bentley.DgnPlatformNET.Elements.ElemDisplayParams.ElemColorRGB"/>.
        /// </summary>
        public virtual unsafe UInt32 ElemColorRGB //!< color. This is the base color for everything the material will make.
            {
            get
                {
                UInt32 s_retVal = NativeBentleyDgnPlatformNetElementsElemDisplayParams.get_ElemColorRGB(m_params);
                GC.KeepAlive(this);
                return s_retVal;
                }
            set
                {
                NativeBentleyDgnPlatformNetElementsElemDisplayParams.set_ElemColorRGB(m_params,value);
                GC.KeepAlive(this);
                }
            }

        /// <summary>
        /// See <see cref="Bentley.DgnPlatformNET.Elements.ElemDisplayParams.Transparency"/>.
        /// </summary>
        public virtual unsafe double Transparency//!< Transparency value between 0.0 (opaque) and 1.0 (completely transparent)
            {
            get
                {
                double s_retVal = NativeBentleyDgnPlatformNetElementsElemDisplayParams.get_Transparency(m_params);
                GC.KeepAlive(this);
                return s_retVal;
                }
            set
                {
                NativeBentleyDgnPlatformNetElementsElemDisplayParams.set_Transparency(m_params,value);
                GC.KeepAlive(this);
                }
            }

        /// <summary>
        /// See <see cref="Bentley.DgnPlatformNET.Elements.ElemDisplayParams.Priority"/>.
        /// </summary>
        public virtual unsafe Int32 Priority//!< @see ElemDisplayParams_Priority
            {
            get
                {
                Int32 s_retVal = NativeBentleyDgnPlatformNetElementsElemDisplayParams.get_Priority(m_params);
                GC.KeepAlive(this);
                return s_retVal;
                }
            set
                {
                NativeBentleyDgnPlatformNetElementsElemDisplayParams.set_Priority(m_params,value);
                GC.KeepAlive(this);
                }
            }
        }
    }
