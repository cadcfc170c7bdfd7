/*
 * Wraps a native element descriptor and decides, per instance, whether this wrapper must release
 * it. Every constructor and the ElementDescrP setter end with AdjustFinalizeRequirement, which
 * keeps the object on the finalization queue only while it holds something to release. Explicit
 * Dispose releases native memory directly. Finalization releases through a marshaller captured
 * when finalization was last re-enabled. ExtractElementDescr and the setter both clear the dirty
 * flag and notify the registered owner.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.Dgn
{
	public partial class ElementHolder : IDisposable
	{
        /// <summary>
        /// Releases the current descriptor only if it is owned, then the original descriptor, then
        /// the XAttribute CRC list, and nulls each field so a second call finds nothing to free.
        /// </summary>
        private void DisposeClass([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            unsafe
            {
                Bentley.DgnPlatform.MSElementDescr* value = this.m_dscr;
                Bentley.DgnPlatform.MSElementDescr* originalDscr = this.m_originalDscr;
                if (value != (Bentley.DgnPlatform.MSElementDescr*)0)
                {
                    bool ownsDescriptor = this.m_ownsDescriptor;
                    if (ownsDescriptor)
                    {
                        // On explicit dispose the descriptor is released directly; on the
                        // finalizer path the release goes through the marshaller that
                        // AdjustFinalizeRequirement stored.
                        if (disposing)
                        {
                            NativeMethods.ReleaseElementDescr(value);
                        }
                        else
                        {
                            NativeMethods.SafeRelease(this.m_marshaller, (Bentley.IRefCounted*)NativeMethods.ToRefCounted(value));
                        }
                    }
                    this.m_dscr = (Bentley.DgnPlatform.MSElementDescr*)0;
                }
                // The original descriptor has no ownership flag, so any non-null value is released
                // here.
                if (originalDscr != (Bentley.DgnPlatform.MSElementDescr*)0)
                {
                    if (disposing)
                    {
                        NativeMethods.ReleaseElementDescr(originalDscr);
                    }
                    else
                    {
                        NativeMethods.SafeRelease(this.m_marshaller, (Bentley.IRefCounted*)NativeMethods.ToRefCounted(originalDscr));
                    }
                    this.m_originalDscr = (Bentley.DgnPlatform.MSElementDescr*)0;
                }
                Bentley.XAttributeCrcList* dtmXAttributeCrcs = this.m_dtmXAttributeCrcs;
                if (dtmXAttributeCrcs != (Bentley.XAttributeCrcList*)0)
                {
                    NativeMethods.DestroyXAttributeCrcList((Bentley.XAttributeCrcListBase*)dtmXAttributeCrcs);
                    NativeMethods.Delete((void*)dtmXAttributeCrcs, 8ul);
                    this.m_dtmXAttributeCrcs = (Bentley.XAttributeCrcList*)0;
                }
                // Keeps this object reachable until every field read and release above has
                // completed.
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Starts from a suppressed state and re-registers only if something needs releasing: an
        /// original descriptor, an owned non-null descriptor, or a CRC list. For example, a holder
        /// built with ownsDescriptor false around a non-null pointer, with no original descriptor
        /// or CRC list, stays suppressed and is never finalized.
        /// </summary>
        internal void AdjustFinalizeRequirement()
        {
            GC.SuppressFinalize(this);
            unsafe
            {
                bool needsFinalization = this.m_originalDscr != (Bentley.DgnPlatform.MSElementDescr*)0 || (this.m_ownsDescriptor && !(this.m_dscr == (Bentley.DgnPlatform.MSElementDescr*)0)) || this.m_dtmXAttributeCrcs != (Bentley.XAttributeCrcList*)0;
                if (needsFinalization)
                {
                    GC.ReRegisterForFinalize(this);
                    // The marshaller is fetched only when finalization is enabled; the finalizer
                    // path of DisposeClass releases through it.
                    this.m_marshaller = NativeMethods.GetReleaseMarshaller();
                }
                GC.KeepAlive(this);
            }
        }

        internal bool IsDirty
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.m_isDirty;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.m_isDirty = value;
            }
        }

        /// <summary>
        /// Takes ownership of dscr; a null pointer leaves the holder empty and not finalizable.
        /// </summary>
        public unsafe ElementHolder(Bentley.DgnPlatform.MSElementDescr* dscr)
        {
            this.m_marshaller = (Bentley.ReleaseMarshaller*)0;
            this.m_dscr = dscr;
            this.m_isDirty = false;
            this.m_ownsDescriptor = true;
            this.m_dtmXAttributeCrcs = (Bentley.XAttributeCrcList*)0;
            this.AdjustFinalizeRequirement();
        }

        /// <summary>
        /// With ownsDescriptor false the caller keeps responsibility for dscr, and neither Dispose
        /// nor the setter releases it.
        /// </summary>
        public unsafe ElementHolder(IntPtr dscr, [MarshalAs(UnmanagedType.U1)] bool ownsDescriptor)
        {
            this.m_dscr = (Bentley.DgnPlatform.MSElementDescr*)dscr.ToPointer();
            this.m_isDirty = false;
            this.m_ownsDescriptor = ownsDescriptor;
            this.m_dtmXAttributeCrcs = (Bentley.XAttributeCrcList*)0;
            this.AdjustFinalizeRequirement();
        }

        public unsafe ElementHolder(IntPtr dscr)
        {
            this.m_dscr = (Bentley.DgnPlatform.MSElementDescr*)dscr.ToPointer();
            this.m_isDirty = false;
            this.m_ownsDescriptor = true;
            this.m_dtmXAttributeCrcs = (Bentley.XAttributeCrcList*)0;
            this.AdjustFinalizeRequirement();
        }

        /// <summary>
        /// Creates an empty owning holder; assigning ElementDescrP later enables finalization if
        /// the new pointer is non-null.
        /// </summary>
        public unsafe ElementHolder()
        {
            this.m_marshaller = (Bentley.ReleaseMarshaller*)0;
            this.m_dscr = (Bentley.DgnPlatform.MSElementDescr*)0;
            this.m_isDirty = false;
            this.m_ownsDescriptor = true;
            this.m_dtmXAttributeCrcs = (Bentley.XAttributeCrcList*)0;
            this.AdjustFinalizeRequirement();
        }

        private void OnDispose()
        {
            this.DisposeClass(true);
        }

        private void OnFinalize()
        {
            this.DisposeClass(false);
        }

        public IElementHolderOwner Owner
        {
            get
            {
                return this.m_owner;
            }
            set
            {
                this.m_owner = value;
            }
        }

        public unsafe void Append(IntPtr nextElement)
        {
            Bentley.DgnPlatform.MSElementDescr* nextElement2 = (Bentley.DgnPlatform.MSElementDescr*)nextElement.ToPointer();
            this.Append(nextElement2);
        }

        public unsafe nint ElementDescriptor
        {
            get
            {
                return new IntPtr((void*)this.m_dscr);
            }
            set
            {
                // Routing through ElementDescrP makes the setter's release, finalization and
                // owner-notification rules apply to this nint property too.
                Bentley.DgnPlatform.MSElementDescr* m_dscr = (Bentley.DgnPlatform.MSElementDescr*)((IntPtr)value).ToPointer();
                this.ElementDescrP = m_dscr;
            }
        }

        public unsafe Bentley.DgnPlatform.MSElementDescr* ElementDescrP
        {
            get
            {
                return this.m_dscr;
            }
            set
            {
                // A different pointer releases the previous owned descriptor, if any, before storing the
                // new one and updating finalization. Assigning the same pointer keeps it. In every
                // case the dirty flag is cleared and the owner is notified.
                Bentley.DgnPlatform.MSElementDescr* dscr = this.m_dscr;
                if (dscr != value)
                {
                    if (dscr != (Bentley.DgnPlatform.MSElementDescr*)0 && this.m_ownsDescriptor)
                    {
                        NativeMethods.ReleaseElementDescr(dscr);
                    }
                    this.m_dscr = value;
                    // Must come after the assignment, because the finalization decision reads the
                    // new m_dscr.
                    this.AdjustFinalizeRequirement();
                }
                this.m_isDirty = false;
                IElementHolderOwner owner = this.m_owner;
                if (owner != null)
                {
                    owner.DescriptorChanged(this);
                }
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Hands the descriptor to the caller, who becomes responsible for it. The holder is left
        /// empty, so Dispose will not release it. Returns null if the holder was already empty.
        /// </summary>
        public unsafe Bentley.DgnPlatform.MSElementDescr* ExtractElementDescr()
        {
            Bentley.DgnPlatform.MSElementDescr* dscr = this.m_dscr;
            this.m_dscr = (Bentley.DgnPlatform.MSElementDescr*)0;
            // With m_dscr now null, this drops finalization unless an original descriptor or a CRC
            // list remains.
            this.AdjustFinalizeRequirement();
            IElementHolderOwner owner = this.m_owner;
            if (owner != null)
            {
                owner.DescriptorChanged(this);
            }
            this.m_isDirty = false;
            return dscr;
        }

        /// <summary>
        /// Sends disposing true to OnDispose and false to OnFinalize; the two differ only in
        /// whether DisposeClass releases directly or through the marshaller.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.OnDispose();
            }
            else
            {
                this.OnFinalize();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        unsafe Bentley.ReleaseMarshaller* m_marshaller;
        unsafe Bentley.DgnPlatform.MSElementDescr* m_dscr;
        unsafe Bentley.DgnPlatform.MSElementDescr* m_originalDscr;
        IElementHolderOwner m_owner;
        uint m_crc;
        unsafe Bentley.XAttributeCrcList* m_dtmXAttributeCrcs;
        bool m_isDirty;
        bool m_ownsDescriptor;
	}
}
