using System;
using System.Collections.Generic;
using System.Collections;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>
    /// The Alignment class implements a horizontal or vertical Alignment.
    /// If the alignment is temporary then it will not be associated
    /// with a Project, and the unmananged pointer to the project
    /// will be null.
    /// </summary>
    public abstract partial class Alignment : IEnumerable<AlignmentElement>
    {
        /// <summary>
        /// A temporary alignment has a null project pointer.
        /// </summary>
        unsafe private ALGalign* AlignmentPointer;
        unsafe private ALGproject* Project;
        public enum StationFormat
        {
            sPLUSsss=3, //s+sss
            ssPLUSss=2, //ss+ss
            ssss=0,
        }

        /// <summary>
        /// The Description of the temporary alignment. This attribute can only be
        /// set for a temporary alignment.
        /// </summary>
        public unsafe string Description
        {
            set
            {
                ALGalign* alignmentPass=this.AlignmentPointer;
                // The string is copied to unmanaged UTF-16 memory for the call; if CheckStandard
                // throws, the free below is skipped and that memory is not released.
                char* stringPass = (char*)Marshal.StringToHGlobalUni(value).ToPointer();
                // Null for the other two fields leaves them for the engine to treat as not being
                // set here.
                Error.CheckStandard(CsMcdSSSDK.scadSDK_cogoAlignmentInfoSet(stringPass, null, null, alignmentPass));
                Marshal.FreeHGlobal((IntPtr)stringPass);
            }
        }
        /// <summary>
        /// The Style of the temporary alignment. This attribute can only be
        /// set for a temporary alignment.
        /// </summary>
        public unsafe string Style
        {
            get { return Module1.AlignmentStyle(this.AlignmentPointer); }
            set
            {
                ALGalign* alignmentPass=this.AlignmentPointer;
                char* stringPass = (char*)Marshal.StringToHGlobalUni(value).ToPointer();
                // Style is the second of the three info slots; Description and the third slot are
                // passed as null.
                Error.CheckStandard(CsMcdSSSDK.scadSDK_cogoAlignmentInfoSet(null, stringPass, null, alignmentPass));
                Marshal.FreeHGlobal((IntPtr)stringPass);
            }
        }

        /// <summary>
        /// A status other than 0 or 1 raises through Error.CheckBool.
        /// </summary>
        public unsafe bool IsValid{get{return Error.CheckBool(
            CsMcdSSSDK.scadSDK_cogoIsValidAlignmentPointer(AlignmentPointer));}}

        public unsafe int Modified
        {
            get{return CsMcdSSSDK.scadSDK_cogoGetAlignmentModified(AlignmentPointer);}
            set{CsMcdSSSDK.scadSDK_cogoSetAlignmentModified(AlignmentPointer,value);}
        }

        /// <summary>Delete a single horizontal or vertical alignment element.</summary>
        public unsafe void Delete(AlignmentElement element)
        {
            ALGalign* alignment=this.AlignmentPointer;
            // The element's pointer is stale after this call and must not be used again.
            Error.CheckStandard(CsMcdSSSDK.scadSDK_cogoDeleteElement(element.UnmanagedPointer,alignment));
        }

        /// <summary>Delete all horizontal or vertical alignment element.</summary>
        public unsafe void EmptyAlignment()
        {
            // The first element is fetched again after each delete rather than stepping to a next
            // element, which would read from an element just removed.
            ALGele* element=CsMcdSSSDK.scadSDK_cogoElementFirst(this.AlignmentPointer);
            if(element!=null)
            {
                do
                {
                    // The status of each delete is checked; if the engine refuses a delete, the
                    // error is raised rather than fetching the same first element again.
                    Error.CheckStandard(CsMcdSSSDK.scadSDK_cogoDeleteElement(element,AlignmentPointer));
                    element=CsMcdSSSDK.scadSDK_cogoElementFirst(this.AlignmentPointer);
                }
                while(element!=null);
            }
        }

        public virtual unsafe IEnumerator<AlignmentElement> GetEnumerator()
        {
            // Each call takes a new snapshot of the element count.
            return new AlignmentEnumerator(AlignmentPointer);
        }
        public virtual unsafe IEnumerator GetEnumeratorOld()
        {
            return new AlignmentEnumerator(AlignmentPointer);
        }
        IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumeratorOld();
        }

        public unsafe IntPtr GetUnmanagedPointer()
        {
            // Exposes the raw engine pointer; it stays valid only as long as the engine keeps the
            // alignment.
            return new IntPtr(AlignmentPointer);
        }
        
        internal unsafe Alignment(ALGproject* project,ALGalign* pointer)
        {
            this.AlignmentPointer=pointer;
            this.Project=project;
        }

        internal unsafe ALGalign* UnmanagedPointer {get{return AlignmentPointer;}set{AlignmentPointer=value;}}
        internal unsafe ALGproject* UnmanagedProjectPointer {get{return Project;}set{Project=value;}}
    }
}
