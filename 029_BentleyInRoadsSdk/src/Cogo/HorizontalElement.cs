/*
 * Provides wrappers for horizontal points and elements: HorizontalPoint holds a raw point pointer,
 * and HorizontalElement adds a name setter and a factory limited to horizontal geometry types.
 */
using System;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>
    /// The HorizontalPoint class wraps an unmanaged horizontal point.
    /// </summary>
    public class HorizontalPoint
    {
        unsafe private ALGpnt* Pointer;
        
        unsafe internal HorizontalPoint(ALGpnt* pointer)
        {
            this.Pointer=pointer;
        }
        internal unsafe ALGpnt* UnmanagedPointer { get { return Pointer; } }
    }

    /// <summary>
    /// The HorizontalElement class is the base class for all horizontal elements in an alignment.
    /// </summary>
    public class HorizontalElement : AlignmentElement
    {
        public unsafe string Name
        {
            set
            {
                // The string is copied to unmanaged memory and freed before the status is checked,
                // so the buffer is released even when the engine reports an error.
                char* stringPass = (char*)Marshal.StringToHGlobalUni(value).ToPointer();
                int status=CsMcdSSSDK.scadSDK_cogoHorizontalElementSetName(UnmanagedPointer,stringPass);
                Marshal.FreeHGlobal((IntPtr)stringPass);
                Error.CheckStandard(status);
            }
        }
        
        /// <summary>
        /// Hides AlignmentElement.Create; only type codes 1, 2 and 4 produce objects, and any other
        /// code, including the event and vertical codes, returns null. Only the circle receives the
        /// alignment pointer.
        /// </summary>
        internal new unsafe static HorizontalElement Create(ALGele* pointer,ALGalign* alignment)
        {
            int elementType=CsMcdSSSDK.scadSDK_cogoElementType(pointer);

            switch(elementType)
            {
                case 1:
                    {
                        return new HorizontalLine(pointer);
                    }
                case 2:
                    {
                        return new HorizontalCircle(pointer,alignment);
                    }
                case 4:
                    {
                        return new HorizontalSpiral(pointer);
                    }
                default:
                    {
                        return null;
                    }
            }
        }

        internal unsafe HorizontalElement(ALGele* pointer) : base(pointer) { }
    }
}
