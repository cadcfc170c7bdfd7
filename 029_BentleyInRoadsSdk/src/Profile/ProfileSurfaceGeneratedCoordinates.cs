using System.Collections.Generic;


namespace Bentley.InRoads.Sdk.Profile
{
   /// <summary>
   /// A surface line in a profile, enumerating its coordinates.
   /// </summary>
   public partial class ProfileSurface : System.Collections.IEnumerable, System.Collections.IEnumerator
   {
      private int Count;
      private int CurrentCoordinateIndex;
      private int SetIndex;
      private int ProfileIndex;
      private int SurfaceIndex;


      /// <summary>
      /// Gets the enumerator.
      /// </summary>
      /// <returns>The collection enumerator</returns>
      public virtual System.Collections.IEnumerator GetEnumerator()
      {
         // Returns itself, so only one enumeration of a surface can run at a time.
         Reset();
         return this;
      }

      /// <summary>
      /// Moves to the next coordinate in the collection
      /// </summary>
      /// <returns>Whether the process succeeded</returns>
      public virtual bool MoveNext()
      {
         return (++CurrentCoordinateIndex < Count);
      }

      /// <summary>
      /// Resets the enumerator
      /// </summary>
      public virtual void Reset()
      {
         CurrentCoordinateIndex = -1;
      }

      /// <summary>
      /// Gets the current ProfileSurfaceCoordinate.
      /// </summary>
      public virtual object Current
      {
         get
         {
            // Builds a coordinate from the current index without a range check.
            return new ProfileSurfaceCoordinate(SetIndex, ProfileIndex, SurfaceIndex, CurrentCoordinateIndex);
         }
      }
   }
}
