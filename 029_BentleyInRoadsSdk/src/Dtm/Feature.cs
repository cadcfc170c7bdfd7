/*
 * Wraps a native DTM feature handle together with its parent surface. Each public property setter
 * pushes one value to the handle through a native call. It then saves the feature to the surface
 * with the same arguments Commit uses, so every property change is written at once. Delete removes
 * the feature from the DTM and Dispose destroys the handle. Both clear Handle, so a Dispose after
 * a successful Delete skips the destroy call. Native status codes become exceptions through
 * Error.CheckStandard.
 */
using System;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Dtm
{
    public unsafe class Feature : IDisposable
    {
        /// <summary>
        /// The Type setter casts these values to int for the native call, so the numbers themselves
        /// are what the native side receives.
        /// </summary>
        public enum FeatureType
        {
            ContourFeature = 21,
            ExteriorBoundary = 20,
            InteriorBoundary = 19,
            BreaklineFeature = 18,
            RandomFeature = 17
        }

        internal Feature(
            void* featureHandle,
            CIVdtmsrf* surface
            )
        {
            Handle = featureHandle;
            Surface = surface;
            // Built once here from the initial handle and returned by Points on every read.
            pointCollection = new FeaturePointCollection(featureHandle);
        }

        public FeatureType Type
        {
            set
            {
                Error.CheckStandard(Module1.scadSDK_ftrSetType(Handle, (int)value));
                // The change is made on the handle first, then written to the surface with the
                // same save call that Commit makes.
                Error.CheckStandard(Module1.scadSDK_ftrSaveToDTM(
                                        Handle,
                                        Surface,
                                        2,
                                        1));
            }
        }

        public string Name
        {
            set
            {
                // The value is copied to an unmanaged UTF-16 string, which is freed after the name
                // call and before the save.
                IntPtr item = Marshal.StringToHGlobalUni(value);
                char* data = (char*)item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_ftrSetName(Handle, data));
                Marshal.FreeHGlobal(item);

                Error.CheckStandard(Module1.scadSDK_ftrSaveToDTM(
                                        Handle,
                                        Surface,
                                        2,
                                        1));
            }
        }

        public string Description
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                char* data = (char*)item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_ftrSetDescription(Handle, data));
                Marshal.FreeHGlobal(item);

                Error.CheckStandard(Module1.scadSDK_ftrSaveToDTM(
                                        Handle,
                                        Surface,
                                        2,
                                        1));
            }
        }

        public string ParentName
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                char* data = (char*)item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_ftrSetParentName(Handle, data));
                Marshal.FreeHGlobal(item);

                Error.CheckStandard(Module1.scadSDK_ftrSaveToDTM(
                                        Handle,
                                        Surface,
                                        2,
                                        1));
            }
        }

        public double Density
        {
            set
            {
                // The density reaches the native call as given, and no range check is made here.
                int hr = Module1.scadSDK_ftrSetPointDensity(Handle, value);
                Error.CheckStandard(hr);

                Error.CheckStandard(Module1.scadSDK_ftrSaveToDTM(
                                        Handle,
                                        Surface,
                                        2,
                                        1));
            }
        }

        public bool IsTriangulationEnabled
        {
            get
            {
                int result = Module1.scadSDK_ftrIsTriangulationEnabled(Handle);
                return Error.CheckBool(result);
            }

            set
            {
                int hr = Module1.scadSDK_ftrEnableTriangulation(
                                    Handle,
                                    value ? 1 : 0);
                Error.CheckStandard(hr);

                Error.CheckStandard(Module1.scadSDK_ftrSaveToDTM(
                                        Handle,
                                        Surface,
                                        2,
                                        1));
            }
        }
        public FeaturePointCollection Points
        {
            get
            {
                return pointCollection;
            }
        }
        public FeatureStyleCollection Styles
        {
            get
            {
                // Unlike Points, a new style collection is built on each read.
                return new FeatureStyleCollection(Handle);
            }
        }

        public void Clear(
            )
        {
            // This only calls the native clear on the handle, and unlike the setters it makes no
            // save to the surface.
            Error.CheckStandard(Module1.scadSDK_ftrClear(Handle));
        }

        public void Delete()
        {
            Error.CheckStandard(Module1.scadSDK_ftrDeleteFromDTM(Handle));
            // Handle is nulled only after the native delete succeeds, so if CheckStandard throws
            // the handle is kept.
            Handle = null;
        }

        protected virtual void Dispose(bool disposing)
        {
            // Native cleanup runs only when called through Dispose(); with disposing false,
            // nothing is released.
            if (disposing)
            {
                if (Handle != null)
                {
                    Error.CheckStandard(Module1.scadSDK_ftrDestroy(Handle));
                    Handle = null;
                }
            }
        }
        #region IDisposable Members
        public void Dispose()
        {
            Dispose(true);
            // This tells the runtime that finalization is no longer needed for this object.
            GC.SuppressFinalize(this);
        }
        #endregion

        internal void* UnmanagedPointer
        {
            get
            {
                return Handle;
            }
            set
            {
                // This replaces only Handle; Surface and the point collection keep what the
                // constructor gave them.
                Handle = value;
            }
        }
        internal CIVdtmsrf* UnmanagedParentPointer
        {
            get
            {
                return Surface;
            }
        }

        private void* Handle;
        private CIVdtmsrf* Surface;
        private FeaturePointCollection pointCollection;
        /// <summary>
        /// This is internal and performs the same save call that each property setter makes after
        /// its change.
        /// </summary>
        internal void Commit()
        {
            Error.CheckStandard(Module1.scadSDK_ftrSaveToDTM(
                                    Handle,
                                    Surface,
                                    2,
                                    1));
        }
    }
}
