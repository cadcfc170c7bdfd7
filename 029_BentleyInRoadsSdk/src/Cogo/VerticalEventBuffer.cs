/*
 * Adds event and regression points to a native vertical alignment, located by station and
 * elevation. Both methods copy the description and feature into unmanaged UTF-16 buffers and pass
 * the feature first to the native call. They free both buffers and only then check the status, so
 * the memory is released before a failing check throws.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    public unsafe partial class VerticalEventBuffer : System.Collections.IEnumerable
    {
        /// <summary>
        /// Set once by the constructor and used by both native calls.
        /// </summary>
        private ALGalign* VerticalAlignmentPointer;

        public void AddEvent(String description, string feature, double station, double elevation)
        {
            IntPtr descriptionItem = Marshal.StringToHGlobalUni(description);
            IntPtr featureItem = Marshal.StringToHGlobalUni(feature);
            int result = Module1.scadSDK_cogoAddVerticalEventPoint((char*)featureItem.ToPointer(), (char*)descriptionItem.ToPointer(), station, elevation, VerticalAlignmentPointer);
            Marshal.FreeHGlobal(descriptionItem);
            Marshal.FreeHGlobal(featureItem);
            Error.CheckStandard(result);
        }


        public void AddRegression(String description, string feature, double station, double elevation)
        {
            IntPtr descriptionItem = Marshal.StringToHGlobalUni(description);
            IntPtr featureItem = Marshal.StringToHGlobalUni(feature);
            // Marshalling and argument order match AddEvent; only the native entry point differs.
            int result = Module1.scadSDK_cogoAddVerticalRegressionPoint((char*)featureItem.ToPointer(), (char*)descriptionItem.ToPointer(), station, elevation, VerticalAlignmentPointer);
            Marshal.FreeHGlobal(descriptionItem);
            Marshal.FreeHGlobal(featureItem);
            Error.CheckStandard(result);
        }

        internal ALGalign* UnmanagedPointer
        {
            get { return VerticalAlignmentPointer; }
        }

        internal VerticalEventBuffer(
            ALGalign* alignment
            )
        {
            VerticalAlignmentPointer = alignment;
        }

    }
}
