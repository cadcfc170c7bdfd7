/*
 * Wraps a native TIN surface pointer and forwards attribute edits, saving, export, copying and
 * deletion to native calls. Error.CheckStandard turns their status codes into exceptions. Each
 * string setter copies its value to an unmanaged UTF-16 buffer and passes it in one slot of
 * scadSDK_dtmSurfaceInfoSet, with null or zero in every other slot, then frees the buffer. The
 * triangle collection is created once in the constructor, while totals, offsets and feature
 * collections are new wrappers on each access. Delete clears SurfacePointer, so later calls on
 * this object pass null to the native side.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Dtm
{
    /// <summary>
    /// Wraps a CIVdtmsrf * and provides TIN related tasks.
    /// </summary>
    public unsafe partial class Surface
    {
        internal Surface(CIVdtmsrf* surface)
        {
            SurfacePointer = surface;
            // Built once here and returned by Triangles on every read.
            MemberTriangles = new TriangleCollection(surface);
        }
        
        internal CIVdtmsrf* UnmanagedPointer
        {
            get { return SurfacePointer; }
            // This replaces only SurfacePointer; MemberTriangles keeps the pointer the constructor
            // received.
            set { SurfacePointer = value; }
        }

        private CIVdtmsrf* SurfacePointer;
        private TriangleCollection MemberTriangles;

        /// <summary>
        /// Name attribute of the Surface.
        /// </summary>
        public string Name
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                void* data = item.ToPointer();
                // Name takes the first string slot, and each following setter moves its value one
                // slot right, up to the seventh slot for ProfileSymbol. The three trailing numbers
                // are zero in every setter here.
                Error.CheckStandard(Module1.scadSDK_dtmSurfaceInfoSet((char *)data, null, null,
                                                       null, null, null,
                                                        null, 0,
                                                        0, 0, SurfacePointer));
                // Deallocate unmanaged memory.
                Marshal.FreeHGlobal(item);
            }
        }

        /// <summary>
        /// Description attribute of the Surface.
        /// </summary>
        public string Description
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                void* data = item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_dtmSurfaceInfoSet(null, (char *)data, null,
                                                       null, null, null,
                                                        null, 0,
                                                        0, 0, SurfacePointer));
                // Deallocate unmanaged memory.
                Marshal.FreeHGlobal(item);
            }
        }

        /// <summary>
        /// Filename attribute of the Surface;.
        /// </summary>
        public string Filename
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                void* data = item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_dtmSurfaceInfoSet(null, null, (char *)data,
                                                       null, null, null,
                                                        null, 0,
                                                        0, 0, SurfacePointer));
                // Deallocate unmanaged memory.
                Marshal.FreeHGlobal(item);
            }
        }

        /// <summary>
        /// Material attribute of the Surface.
        /// </summary>
        public string Material
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                void* data = item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_dtmSurfaceInfoSet(null, null, null,
                                                       (char *)data, null, null,
                                                       null, 0,
                                                       0, 0, SurfacePointer));
                // Deallocate unmanaged memory.
                Marshal.FreeHGlobal(item);
            }
        }

        /// <summary>
        /// Preference attribute of the Surface.
        /// </summary>
        public string Preference
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                void* data = item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_dtmSurfaceInfoSet(null, null, null,
                                                       null, (char *)data, null,
                                                       null, 0,
                                                       0, 0, SurfacePointer));
                // Deallocate unmanaged memory.
                Marshal.FreeHGlobal(item);
            }
        }

        /// <summary>
        /// Cross-section symbology attribute of the Surface.
        /// </summary>
        public string CrossSectionSymbol
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                void* data = item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_dtmSurfaceInfoSet(null, null, null,
                                                       null, null, (char *)data,
                                                       null, 0,
                                                       0, 0, SurfacePointer));
                // Deallocate unmanaged memory.
                Marshal.FreeHGlobal(item);
            }
        }

        /// <summary>
        /// Profile symbology attribute of the Surface.
        /// </summary>
        public string ProfileSymbol
        {
            set
            {
                IntPtr item = Marshal.StringToHGlobalUni(value);
                void* data = item.ToPointer();
                Error.CheckStandard(Module1.scadSDK_dtmSurfaceInfoSet(null, null, null,
                                                       null, null, null,
                                                       (char *)data, 0,
                                                       0, 0, SurfacePointer));
                // Deallocate unmanaged memory.
                Marshal.FreeHGlobal(item);
            }
        }


        public SurfaceTotals Totals
        {
            get
            {
                // A new totals object is built on each read over the same surface.
                return new SurfaceTotals(SurfacePointer);
            }
        }

        /// <summary>
        /// A read-only collection containing the 16 surface offsets.
        /// Indexes range from 0 to 15.
        /// </summary>
        public System.Collections.ArrayList Offsets
        {
            get
            {
                // Sixteen Offset wrappers, indexes 0 to 15, are rebuilt on every read. Inserting
                // at an index equal to the current count appends, so item i sits at position i.
                ArrayList offsetList = new ArrayList(16); // of type Offset
                for (int index = 0; index < 16; index++)
                {
                    Offset item = new Offset(SurfacePointer, index);
                    offsetList.Insert(index, item);
                }

                // The read-only wrapper stops callers from adding or removing entries, while the
                // Offset objects themselves are returned as built.
                return ArrayList.ReadOnly(offsetList);
            }
        }

        /// <summary>
        /// Gets the TriangleCollection of this Surface.
        /// </summary>
        public TriangleCollection Triangles
        {
            // This returns the instance built in the constructor, so all callers share one
            // collection.
            get { return MemberTriangles; }
        }

        public void CopyPortionOf(Surface surfaceToOverwrite,
                                  System.Collections.Generic.List<Bentley.InRoads.Sdk.Common.Point3d> clipBoundary)
        {
            // unpack points current X, Y, and Z units are meters so we don't have to convert.
            unsafe
            {
                DPoint3d* points = null;
                // The byte size is the point count times sizeof(DPoint3d), so a four-point
                // boundary allocates four records filled in list order. An empty boundary gives
                // size 0, the loop writes nothing, and the native call receives a count of 0.
                uint size = (uint)(clipBoundary.Count * sizeof(DPoint3d));
                points = (DPoint3d*)Module1.@new(size);
                for (int i = 0; i < clipBoundary.Count; i++)
                {
                    DPoint3d* item = points + i;
                    item->x = clipBoundary[i].X;
                    item->y = clipBoundary[i].Y;
                    item->z = clipBoundary[i].Z;
                }
                // The return code is checked after the buffer is freed.
                int status = Module1.scadSDK_dtmCopyPortionOfSurface(
                                    clipBoundary.Count,
                                    points,
                                    SurfacePointer,
                                    surfaceToOverwrite.SurfacePointer);

                // Freeing before CheckStandard means the native buffer is released even when the
                // copy fails and the check throws.
                if (points != null)
                {
                    Module1.delete(points);
                }
                Error.CheckStandard(status);
            }
        }

        public FeatureCollection GetFeatures()
        {
            // Each call builds a new FeatureCollection over this surface pointer.
            return new FeatureCollection(SurfacePointer);
        }


        public void Empty()
        {
            // Empty passes 1 and keeps SurfacePointer, whereas Delete passes 0 and clears it.
            Error.CheckStandard(Module1.scadSDK_dtmSurfaceDelete(SurfacePointer, 1));
        }
        public void Delete()
        {
            Error.CheckStandard(Module1.scadSDK_dtmSurfaceDelete(SurfacePointer, 0));
            // The pointer is cleared only after the native delete succeeds, so if CheckStandard
            // throws it is kept.
            SurfacePointer = null;
        }

        public void Save(String filename)
        {
            IntPtr item = Marshal.StringToHGlobalUni(filename);
            void* data = item.ToPointer();
            // Save and SaveToLandXml share one pattern: copy the filename to UTF-16, call, check,
            // then free.
            Error.CheckStandard(Module1.scadSDK_dtmSurfaceSave(SurfacePointer, (char*)data));
            Marshal.FreeHGlobal(item);
        }

        public void SaveToLandXml(string filename)
        {
            IntPtr item = Marshal.StringToHGlobalUni(filename);
            void* data = item.ToPointer();
            // This writes this surface's pointer out to LandXML, unlike SaveDtmFileAsLandXmlFile,
            // which starts from a DTM filename.
            Error.CheckStandard(Module1.scadSDK_dtmSurfaceObjectToLandXML(SurfacePointer, (char*)data));
            Marshal.FreeHGlobal(item);
        }

        /// <summary>
        /// This is static and works from two filenames alone, needing no Surface instance.
        /// </summary>
        public static void SaveDtmFileAsLandXmlFile(string dtmFilename, string landXmlFilename)
        {
            IntPtr dtmItem = Marshal.StringToHGlobalUni(dtmFilename);
            void* dtmData = dtmItem.ToPointer();

            IntPtr landXmlItem = Marshal.StringToHGlobalUni(landXmlFilename);
            void* landXmlData = landXmlItem.ToPointer();

            // Both strings are allocated before the native call and both are freed after it.
            Error.CheckStandard(Module1.scadSDK_dtmSurfaceToLandXML((char*)dtmData, (char*)landXmlData));
            // Deallocate unmanaged memory.
            Marshal.FreeHGlobal(dtmItem);
            Marshal.FreeHGlobal(landXmlItem);
        }

        /// <summary>
        /// Determines if a point lies inside of a TIN or not.
        /// </summary>
        /// <param name="point">The point to check.</param>
        /// <returns>true if the point is within the TIN and false otherwise.</returns>
        public bool IsOnSurface(Common.Point2d point)
        {
            try
            {
                // The 2D point is lifted to Z 0.0 for FindTriangle, and it counts as on the
                // surface only when the result holds exactly three items.
                Common.Point3d location = new Common.Point3d(point.X, point.Y, 0.0);
                return (FindTriangle(location).Count == 3);
            }
            catch (Exception)
            {
            }

            // Any exception from building the point or from FindTriangle is caught and reported as
            // false, the same result as a point outside the TIN.
            return false;
        }
   }
}
