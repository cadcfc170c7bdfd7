/*
 * Addresses one point of a feature as a feature handle plus a point index, forwarding each
 * operation to the engine with that pair.
 */
using System;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Dtm
{
    /// <summary>
    /// The feature point class is an enumerator for points specific to a feature.
    /// </summary>
    public class FeaturePoint
    {
        private int InternalIndex;
        unsafe private void* Handle;

        public unsafe void Move(double deltaX,double deltaY,double deltaZ)
        {
            int index=InternalIndex;
            // The count argument 1 limits the move to this point alone, shifting it by the three
            // deltas.
            Error.CheckStandard(CsMcdSSSDK.scadSDK_ftrMovePoints(Handle,index,1,deltaX,deltaY,deltaZ));
        }
        public unsafe bool IsDiscontinuous
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get 
            {
                int ind=InternalIndex;
                return Error.CheckBool(CsMcdSSSDK.scadSDK_ftrIsDiscontinuity(Handle,ind));
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                // The engine takes an int, so true becomes 1 and false 0; the getter reads back
                // through CheckBool, where any other status goes to Throw.
                int value2=value==false?0:1;
                int ind=InternalIndex;
                Error.CheckStandard(CsMcdSSSDK.scadSDK_ftrSetDiscontinuity(Handle,ind,value2));
            }
        }
        internal unsafe FeaturePoint(void* featureHandle,int index)
        {
            this.Handle=featureHandle;
            this.InternalIndex=index;
        }

        internal unsafe void* UnmanagedPointer{get{return Handle;}set{Handle=value;}}
        internal int Index{get{return InternalIndex;}set{InternalIndex=value;}}
    }
}
