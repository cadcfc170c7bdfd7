/*
 * Wraps a native CIF point definition, either borrowed from a caller's pointer or allocated and
 * constructed by the parameterless constructor. Only allocated instances own their native object.
 * FreeNative destroys and deletes that object and nulls the pointer, so repeated disposal is
 * harmless. Type reads and writes the first 16 bits of the native object directly, while
 * CustomProviderId lives only in the managed wrapper. Clone produces a new owning instance and
 * copies the native contents into it.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.Dgn
{
	public class PointDefinition : IDisposable
	{
        /// <summary>
        /// True only for instances created by the parameterless constructor, which therefore must
        /// free the native object.
        /// </summary>
        private bool m_ownsDef;
        /// <summary>
        /// Borrows the pointer: the wrapper never frees it, and finalization is suppressed because
        /// there is nothing to release.
        /// </summary>
        public unsafe PointDefinition(Bentley.DgnPlatform.CIF.PointDefinition* pointDefinition)
        {
            this.m_pointDefinition = pointDefinition;
            this.m_ownsDef = false;
            GC.SuppressFinalize(this);
        }

        public PointDefinition()
        {
            unsafe
            {
                Bentley.DgnPlatform.CIF.PointDefinition* native = (Bentley.DgnPlatform.CIF.PointDefinition*)NativeMethods.New(144ul);
                // constructed is set only once construction has finished. If
                // ConstructPointDefinition throws, the finally block deletes the raw block so it does
                // not leak. If allocation returns null, the wrapper holds a null pointer.
                bool constructed = false;
                try
                {
                    Bentley.DgnPlatform.CIF.PointDefinition* pointDefinition;
                    if (native == null)
                    {
                        pointDefinition = (Bentley.DgnPlatform.CIF.PointDefinition*)0;
                        constructed = true;
                    }
                    else
                    {
                        pointDefinition = NativeMethods.ConstructPointDefinition(native);
                        constructed = true;
                    }
                    this.m_pointDefinition = pointDefinition;
                    this.m_ownsDef = true;
                }
                finally
                {
                    if (!constructed)
                    {
                        NativeMethods.Delete((void*)native, 144ul);
                    }
                }
                GC.KeepAlive(this);
            }
        }

        private void FreeNative()
        {
            unsafe
            {
                if (this.m_ownsDef)
                {
                    Bentley.DgnPlatform.CIF.PointDefinition* pointDefinition = this.m_pointDefinition;
                    if (pointDefinition != (Bentley.DgnPlatform.CIF.PointDefinition*)0)
                    {
                        // The native destructor runs before the memory block is freed, the reverse
                        // of the allocate-then-construct order in the constructor.
                        NativeMethods.DestroyPointDefinition(pointDefinition);
                        NativeMethods.Delete((void*)pointDefinition, 144ul);
                        this.m_pointDefinition = null;
                    }
                }
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// The copy owns its own native object, filled by AssignPointDefinition from this instance.
        /// CustomProviderId is not copied, so the clone reports 0.
        /// </summary>
        public PointDefinition Clone()
        {
            unsafe
            {
                PointDefinition pointDefinition = new PointDefinition();
                NativeMethods.AssignPointDefinition(pointDefinition.m_pointDefinition, this.m_pointDefinition);
                GC.KeepAlive(this);
                return pointDefinition;
            }
        }

        public uint CustomProviderId
        {
            get
            {
                return this.m_customProviderId;
            }
            set
            {
                this.m_customProviderId = value;
            }
        }

        public PointDefinitionType Type
        {
            get
            {
                unsafe
                {
                    // The type code is the first short in the native object; the cast to
                    // PointDefinitionType does not check that the value is a defined member.
                    short typeCode = *(short*)this.m_pointDefinition;
                    return (PointDefinitionType)typeCode;
                }
            }
            set
            {
                unsafe
                {
                    *(short*)this.m_pointDefinition = (short)value;
                }
            }
        }

        /// <summary>
        /// Returns the raw pointer without transferring ownership; an owning wrapper still frees it
        /// on Dispose.
        /// </summary>
        public unsafe Bentley.DgnPlatform.CIF.PointDefinition* UnManaged()
        {
            return this.m_pointDefinition;
        }

        /// <summary>
        /// Both branches call FreeNative, so explicit disposal and finalization behave the same.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.FreeNative();
            }
            else
            {
                this.FreeNative();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        unsafe Bentley.DgnPlatform.CIF.PointDefinition* m_pointDefinition;
        uint m_customProviderId;
	}
}
