/*
 * Adds event and regression points to a native horizontal alignment. Each add method copies its
 * three strings into unmanaged UTF-16 buffers and passes them with the geometry to a native call.
 * It then frees the buffers and only afterwards checks the returned status, so the memory is
 * released before a failing check throws. AddRegressionPointsToCogoBuffer is a separate native
 * call on the same alignment pointer.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    public unsafe partial class HorizontalEventBuffer : System.Collections.IEnumerable
    {
        /// <summary>
        /// This is the only state: the alignment handed to the constructor, shared by every native
        /// call here and exposed as UnmanagedPointer.
        /// </summary>
        private ALGalign* HorizontalAlignmentPointer;

        public void AddEvent(string name, string description, string feature, double station, double offset)
        {
            IntPtr nameItem = Marshal.StringToHGlobalUni(name);
            IntPtr descriptionItem = Marshal.StringToHGlobalUni(description);
            IntPtr featureItem = Marshal.StringToHGlobalUni(feature);
            // The native call receives name, feature, description in that order, which differs
            // from this method's parameter order, and the location is given as station and offset.
            int result = Module1.scadSDK_cogoAddHorizontalEventPointFromStationOffset((char*)nameItem.ToPointer(), (char*)featureItem.ToPointer(), (char*)descriptionItem.ToPointer(), station, offset, HorizontalAlignmentPointer);
            Marshal.FreeHGlobal(nameItem);
            Marshal.FreeHGlobal(descriptionItem);
            Marshal.FreeHGlobal(featureItem);
            Error.CheckStandard(result);
        }

        public void AddEvent(String name, String description, string feature, Common.Point3d point)
        {
            IntPtr nameItem = Marshal.StringToHGlobalUni(name);
            IntPtr descriptionItem = Marshal.StringToHGlobalUni(description);
            IntPtr featureItem = Marshal.StringToHGlobalUni(feature);
            // Marshalling matches the station/offset overload, but here the location is the
            // point's X, Y and Z.
            int result = Module1.scadSDK_cogoAddHorizontalEventPointFromXY((char*)nameItem.ToPointer(), (char*)featureItem.ToPointer(), (char*)descriptionItem.ToPointer(), point.X, point.Y, point.Z, HorizontalAlignmentPointer);
            Marshal.FreeHGlobal(nameItem);
            Marshal.FreeHGlobal(descriptionItem);
            Marshal.FreeHGlobal(featureItem);
            Error.CheckStandard(result);
        }

        public void AddRegression(string name, string description, string feature, Common.Point3d point, double station, double offset)
        {
            IntPtr nameItem = Marshal.StringToHGlobalUni(name);
            IntPtr descriptionItem = Marshal.StringToHGlobalUni(description);
            IntPtr featureItem = Marshal.StringToHGlobalUni(feature);
            // Regression points carry both the XYZ point and a station and offset, all passed
            // together in one call.
            int result = Module1.scadSDK_cogoAddHorizontalRegressionPoint((char*)nameItem.ToPointer(), (char*)featureItem.ToPointer(), (char*)descriptionItem.ToPointer(), point.X, point.Y, point.Z, station, offset, HorizontalAlignmentPointer);
            Marshal.FreeHGlobal(nameItem);
            Marshal.FreeHGlobal(descriptionItem);
            Marshal.FreeHGlobal(featureItem);
            Error.CheckStandard(result);
        }

        public void AddRegressionPointsToCogoBuffer()
        {
            Error.CheckStandard(Module1.scadSDK_cogoAddRegressionPointsToCogoBuffer(HorizontalAlignmentPointer));
        }

        internal ALGalign* UnmanagedPointer
        {
            get { return HorizontalAlignmentPointer; }
        }

        internal HorizontalEventBuffer(
            ALGalign* alignment
            )
        {
            HorizontalAlignmentPointer = alignment;
        }
    }
}
