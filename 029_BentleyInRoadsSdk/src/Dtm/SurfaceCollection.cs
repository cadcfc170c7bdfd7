using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk;
using Bentley.InRoads.Sdk.Common;
using System.Collections;

namespace Bentley.InRoads.Sdk.Dtm
{
   /// <summary>
   /// Surface collection
   /// </summary>
   public partial class SurfaceCollection : IEnumerable
   {
      private List<Surface> Surfaces;

      /// <summary>
      /// The surface to set as active
      /// </summary>
      public Surface Active
      {
         set
         {
            unsafe
            {
               Error.CheckStandard(InRoadsSDKPort.scadSDK_dtmSetActiveSurface(value.UnmanagedPointer));
            }
         }
      }

      #region IEnumerable Members

      /// <summary>
      /// Return an IEnumerator over this collection.
      /// </summary>
      /// <returns>Returns an IEnumerator over this collection</returns>
      public virtual IEnumerator GetEnumerator()
      {
         return Surfaces.GetEnumerator();
      }

      #endregion

      /// <summary>
      /// Imports Land XML into a given surface
      /// (i.e., to import Land XML data into InRoads).
      /// </summary>
      /// <param name="filename">Filename of the Land XML file
      /// which contains the Surface data to import</param>
      /// <param name="featureSeedName">Name of the seed which
      /// will be used for the resulting features</param>
      public static void ImportLandXml(string filename, string featureSeedName)
      {
         unsafe
         {
            System.IntPtr ptrFilename = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(filename);
            void* lpFilename = ptrFilename.ToPointer();
            System.IntPtr ptrSeed = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(featureSeedName);
            char* lpSeed = (char*)ptrSeed.ToPointer();

            // The seed name is passed together with the file; both buffers are freed before the
            // result is checked, so a failure leaks nothing.
            int retVal = InRoadsSDKPort.scadSDK_LandXMLToInRoads((char*)lpFilename, lpSeed);

            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrFilename);
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrSeed);

            // Only the value 1 is treated as failure; every other return value counts as success.
            if (retVal == 1)//ECHECKFAIL
            {
               throw new Exception("");
            }
         }
      }

      /// <summary>
      /// Gets the file version of the specified surface file.
      /// </summary>
      /// <param name="filename">The name of the file</param>
      /// <returns>The surface file version</returns>
      public static FileVersion GetFileVersion(string filename)
      {
         unsafe
         {
            System.IntPtr ptrFilename = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(filename);
            // No existence check, unlike Project.GetFileVersion; a missing file is handled
            // entirely by the engine.
            DtmFileVersion.DtmFileVersionEnum surfaceFileType = InRoadsSDKPort.scadSDK_dtmGetFileVersion((char*)ptrFilename.ToPointer());
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrFilename);
            // Cast directly; engine codes outside 0 to 6 become unnamed FileVersion values.
            return (FileVersion)surfaceFileType;
         }
      }

      /// <summary>
      /// Builds a SurfaceCollection
      /// </summary>
      internal SurfaceCollection()
      {
         // The list is built once at construction; SdkManager.Surfaces makes a new collection on
         // each access to get current contents.
         Surfaces = new List<Surface>();
         UpdateSurfaces();
      }

      /// <summary>
      /// Types of surfaces that we might load up
      /// </summary>
      public enum FileVersion
      {
         Unknown = 0,
         Unsupported = 1,
         Version7x = 2,
         Version80to81 = 3,
         Version82to84 = 4,
         Version85 = 5,
         Version87to811 = 6
      }
   }
}
