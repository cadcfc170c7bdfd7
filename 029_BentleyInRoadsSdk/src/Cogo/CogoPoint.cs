using System;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>The Cogo Point class is used to represent Points in the COGO
    /// point file.  The class is used to retrieve and update data in the Point file.</summary>
    public class CogoPoint : AlignmentElement
    {
        /// <summary>
        /// Returns the raw engine element pointer, valid only while the engine keeps the point.
        /// </summary>
        public unsafe IntPtr GetUnmanagedPointer()
        {
            return new IntPtr(UnmanagedPointer);
        }
        
        /// <summary>
        /// Created from engine flag 512.
        /// </summary>
        internal unsafe CogoPoint(ALGele* pointer) : base(pointer) { }
    }
}
