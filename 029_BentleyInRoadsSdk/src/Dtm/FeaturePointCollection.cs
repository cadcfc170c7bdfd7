using System;
using System.Collections;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Dtm
{
    /// <summary>
    /// The FeaturePointCollection class is an enumerator for the collection of points in a feature.
    /// </summary>
    public class FeaturePointCollection : IEnumerable,IEnumerator
    {
        int Index;
        unsafe private void* UnmanagedPointer;

        public virtual unsafe IEnumerator GetEnumerator()
        {
            return new FeaturePointCollection(UnmanagedPointer);
        }
        public virtual unsafe object Current
        {
            get
            {
                // Each read builds a new point wrapper at the current index.
                return new FeaturePoint(UnmanagedPointer,Index);
            }
        }
        public virtual void Reset()
        {
            // Reset sets the index to -1, so the first MoveNext moves to point 0.
            Index=-1;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual unsafe bool MoveNext()
        {
            // The count is read from the engine on each step, so points removed during a walk
            // shorten it at once.
            int count=CsMcdSSSDK.scadSDK_ftrGetPointCount(UnmanagedPointer);
            int nowIndex=Index;
            // Stepping stops at count minus one; with 3 points the index goes -1, 0, 1, 2.
            if(nowIndex<count-1)
            {
                Index=nowIndex+1;
                return true;
            }
            return false;
        }
        public unsafe FeaturePoint CurrentPoint
        {
            get
            {
                return new FeaturePoint(UnmanagedPointer,Index);
            }
        }
        /// <summary>
        /// Remove the current item
        /// </summary>
        /// <remarks> Can be ambigiously defined
        /// </remarks>
        public unsafe void Remove()
        {
            // Removes one point at the current index, then the position returns to the start.
            Error.CheckStandard(CsMcdSSSDK.scadSDK_ftrRemovePoints(UnmanagedPointer,Index,1));
            Reset();
        }
        public unsafe void Clear()
        {
            // Count is read just before removal so every present point is removed.
            int count=CsMcdSSSDK.scadSDK_ftrGetPointCount(UnmanagedPointer);
            Error.CheckStandard(CsMcdSSSDK.scadSDK_ftrRemovePoints(UnmanagedPointer,0,count));
            Reset();
        }
        /// <summary>
        /// Read from the engine on each access.
        /// </summary>
        public unsafe int Count{get{return CsMcdSSSDK.scadSDK_ftrGetPointCount(UnmanagedPointer);}}

        internal unsafe FeaturePointCollection(void* featureHandle)
        {
            this.UnmanagedPointer=featureHandle;
            Reset();
        }
    }
}
