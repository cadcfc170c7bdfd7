using System.Collections.Generic;
using System.Collections;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>Get a reference to a cant alignment or set this alignment 
    /// as the active cant alignment.</summary>
    public class CantAlignment : IEnumerable
    {
        /// <summary>
        /// The horizontal alignment is kept alongside the cant alignment it belongs to.
        /// </summary>
        unsafe private ALGalign* HorizontalAlignmentPointer;
        unsafe private ALGalign* CantAlignmentPointer;

        /// <summary>Set this cant alignment as the active cant alignment.</summary>
        public unsafe void SetActive()
        {
            // Makes this the engine's active cant alignment; a failing status raises.
            Error.CheckStandard(CsMcdSSSDK.scadSDK_cogoSetActiveCantAlignment(CantAlignmentPointer));
        }
        public virtual unsafe IEnumerator GetEnumerator()
        {
            // Each call walks the current elements of the cant alignment.
            return new AlignmentEnumerator(CantAlignmentPointer);
        }
        
        internal unsafe CantAlignment(ALGalign* horizontalAlignment,ALGalign* cantAlignment)
        {
            HorizontalAlignmentPointer=horizontalAlignment;
            CantAlignmentPointer=cantAlignment;
        }

        internal unsafe ALGalign* UnmanagedPointer {get{return CantAlignmentPointer;}}
        internal unsafe ALGalign* UnmanagedHorizontalAlignmentPointer {get{return HorizontalAlignmentPointer;}}
    }
}
