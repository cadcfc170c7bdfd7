using System;
using Bentley.InRoads.Sdk.Cogo;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Dtm
{
   /// <summary>
   /// Geometry Connector Offset class.
   /// </summary>
   public class Offset
   {
      private int Index;
      private unsafe CIVdtmsrf* SurfacePointer;

      /// <summary>
      /// Builds a Offset from the given surface
      /// </summary>
      /// <param name="surface">The containing surface</param>
      /// <param name="index">The index</param>
      internal unsafe Offset(CIVdtmsrf* surface, int index)
      {
         // Only the surface pointer and index are kept; no copy of the offset's data is made.
         SurfacePointer = surface;
         Index = index;
      }

      /// <summary>
      /// Returns the surface pointer, not a pointer to this offset.
      /// </summary>
      internal unsafe CIVdtmsrf* UnmanagedPointer
      {
         get
         {
            return SurfacePointer;
         }
      }
   }
}
