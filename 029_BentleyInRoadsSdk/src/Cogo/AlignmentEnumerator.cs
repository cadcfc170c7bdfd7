/*
 * Walks the elements of one unmanaged alignment by position. Reset asks the engine for the element
 * count, MoveNext steps an index against that stored count, and Current fetches the element at the
 * index and wraps it through AlignmentElement.Create. The constructor calls Reset, so a new
 * enumerator starts before the first element.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>The enumerator class is used to enumerate through 
    /// the alignment elements by value, the Reset() method does not load
    /// new elements each time it is called.</summary>
    public class AlignmentEnumerator : IEnumerator<AlignmentElement>
    {
        unsafe private ALGalign* Alignment;
        int ElementCount;
        int ElementIndex;

        /// <summary>
        /// Pre-increments, so with a count of 3 the index goes 0, 1, 2 returning true and then 3
        /// returning false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool MoveNext()
        {
            return (++ElementIndex) < ElementCount;
        }
        public virtual unsafe void Reset()
        {
            ElementCount=CsMcdSSSDK.scadSDK_cogoCountNumberOfElements(Alignment);
            ElementIndex=-1;
        }
        object IEnumerator.Current
        {
            get
            {
                return Current;
            }
        }

        /// <summary>
        /// Queries the engine on every read, so each access builds a new wrapper; a null element
        /// from the engine raises a plain Exception.
        /// </summary>
        public unsafe AlignmentElement Current
        {
            get
            {
                ALGele* element=CsMcdSSSDK.scadSDK_cogoElementByIndex(Alignment,ElementIndex);
                if(element==null)
                {
                    throw(new Exception());
                }
                ALGalign* alignment=Alignment;
                return Cogo.AlignmentElement.Create(element,alignment);
            }
        }
        

        internal unsafe AlignmentEnumerator(ALGalign* alignment)
        {
            this.Alignment=alignment;
            Reset();
        }

        internal unsafe ALGalign* UnmanagedPointer {get{return Alignment;}}

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if(false==disposing)
            {
                GC.SuppressFinalize(this);
            }
        }
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
