using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.InRoads.Sdk.Dtm;
using Bentley.InRoads.Sdk.Cogo;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Profile
{
   /// <summary>
   /// A collection of Profile surfaces
   /// </summary>
   public partial class ProfileSurfaceCollection : IEnumerable, IEnumerator
   {
      private int Count;
      private int CurrentSurfaceIndex;
      private int ProfileIndex;
      private int SetIndex;

      /// <summary>
      /// Gets the enumerator.
      /// </summary>
      /// <returns>The collection enumerator</returns>
      public virtual IEnumerator GetEnumerator()
      {
         // Each call returns a separate copy positioned before the first surface, so loops
         // do not share a position.
         ProfileSurfaceCollection enumerator = (ProfileSurfaceCollection)MemberwiseClone();
         enumerator.Reset();
         return enumerator;
      }

      /// <summary>
      /// Moves to the next surface in the collection
      /// </summary>
      /// <returns>Whether the process succeeded</returns>
      public virtual bool MoveNext()
      {
         // Relies on CurrentSurfaceIndex starting at -1 so that the first call lands on index 0.
         return (++CurrentSurfaceIndex < Count);
      }

      /// <summary>
      /// Resets the enumerator
      /// </summary>
      public virtual void Reset()
      {
         CurrentSurfaceIndex = -1;
      }

      /// <summary>
      /// Gets the current ProfileSurface.
      /// </summary>
      public virtual object Current
      {
         get
         {
            // Unlike the set enumerators, this does not check range; reading before MoveNext or
            // past the end passes an out-of-range index to ProfileSurface.
            return new ProfileSurface(SetIndex, ProfileIndex, CurrentSurfaceIndex);
         }
      }
   }

   /// <summary>
   /// The interface to one profile
   /// </summary>
   public class Profile
   {
      private int SetIndex;
      private int ProfileIndex;

      /// <summary>
      /// A new collection is built on every read, so each access starts its own enumeration.
      /// </summary>
      public ProfileSurfaceCollection Surfaces
      {
         get
         {
            return new ProfileSurfaceCollection(SetIndex, ProfileIndex);

         }
      }

      internal Profile(int setIndex, int profileIndex)
      {
         SetIndex = setIndex;
         ProfileIndex = profileIndex;
      }
   }

   /// <summary>
   /// The collection of profiles
   /// </summary>
   public partial class ProfileSet : IEnumerable, IEnumerator
   {
      private int Count;
      private int CurrentProfileIndex;
      private int SetIndex;

      /// <summary>
      /// Gets the enumerator.
      /// </summary>
      /// <returns>The collection enumerator</returns>
      public virtual IEnumerator GetEnumerator()
      {
         // Same as the surface collection; each call returns a separate copy positioned before
         // the first profile.
         ProfileSet enumerator = (ProfileSet)MemberwiseClone();
         enumerator.Reset();
         return enumerator;
      }

      /// <summary>
      /// Moves to the next profile in the collection
      /// </summary>
      /// <returns>Whether the process succeeded</returns>
      public virtual bool MoveNext()
      {
         return (++CurrentProfileIndex < Count);
      }

      /// <summary>
      /// Resets the enumerator
      /// </summary>
      public virtual void Reset()
      {
         CurrentProfileIndex = -1;
      }

      /// <summary>
      /// Gets the current Profile.
      /// </summary>
      public virtual object Current
      {
         get
         {
            // No range check; an index of -1 or Count is passed on as is.
            return new Profile(SetIndex, CurrentProfileIndex);
         }
      }

   }

   /// <summary>
   ///  The top level container for all ProfileSets
   /// </summary>
   public partial class ProfileSetCollection : IEnumerable, IDisposable
   {
      /// <summary>
      /// Built during type initialization, so the profile scan runs on first use of the type,
      /// possibly before SdkManager.Initialize.
      /// </summary>
      private static readonly ProfileSetCollection _Instance = new ProfileSetCollection();
      private HorizontalAlignment HorzMisavan = null;
      private int Count = 0;

      /// <summary>
      /// Set a horizontal alignment filter.
      /// </summary>
      /// <param name="horizontalAlignement">The horizontal alignement to use as a filter</param>
      public void SetHorizontalAlignmentFilter(HorizontalAlignment horizontalAlignement)
      {
         HorzMisavan = horizontalAlignement;
         RescanProfileSets();
      }

      public void ClearHorizontalAlignmentFilter()
      {
         HorzMisavan = null;
         RescanProfileSets();
      }

      /// <summary>
      /// Gets the enumerator.
      /// </summary>
      /// <returns>The collection enumerator</returns>
      public virtual IEnumerator GetEnumerator()
      {
         // Rescanning here lets the count follow the current filter and engine state.
         RescanProfileSets();
         return new ProfileSetCollectionEnum(Count);
      }

      /// <summary>
      /// Gets the singleton instance.
      /// </summary>
      internal static ProfileSetCollection Instance
      {
         get
         {
            return ProfileSetCollection._Instance;
         }
      }

      /// <summary>
      /// Builds this instance.
      /// </summary>
      internal ProfileSetCollection()
      {
         HorzMisavan = null;
         RescanProfileSets();
      }

      protected virtual void Dispose(bool disposing)
      {
         if (disposing)
         {
            // Frees the engine's profile set storage, while the singleton itself stays reachable
            // afterwards.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_profileSetsFree());
         }
      }

      /// <summary>
      /// Disposes of this object.
      /// </summary>
      public void Dispose()
      {
         Dispose(true);
         System.GC.SuppressFinalize(this);
      }
   }


   /// <summary>
   /// The collection of profile sets
   /// </summary>
   public class ProfileSetCollectionEnum : IEnumerator
   {
      private int Count = 0;
      private int CurrentSetIndex = 0;

      /// <summary>
      /// Moves to the next set in the collection
      /// </summary>
      /// <returns>Whether the process succeeded</returns>
      public virtual bool MoveNext()
      {
         return (++CurrentSetIndex < Count);
      }

      /// <summary>
      /// Resets the enumerator
      /// </summary>
      public virtual void Reset()
      {
         CurrentSetIndex = -1;
      }

      /// <summary>
      /// Gets the current ProfileSet.
      /// </summary>
      public virtual object Current
      {
         get
         {
            // Reading outside 0 to Count-1 throws InvalidOperationException, as IEnumerator
            // requires.
            if (CurrentSetIndex >= 0 && CurrentSetIndex < Count)
            {
               return new ProfileSet(CurrentSetIndex);
            }
            throw new InvalidOperationException();
         }
      }

      internal ProfileSetCollectionEnum(int count)
      {
         Count = count;
         CurrentSetIndex = -1;
      }
   }

   /// <summary>
   /// A collection of profile surface coordinate indices
   /// </summary>
   public class ProfileSurfaceCoordinate
   {
      private int SetIndex;
      private int ProfileIndex;
      private int SurfaceIndex;
      private int CoordinateIndex;

      /// <summary>
      /// Stores indices only; the coordinate is resolved in the engine when needed.
      /// </summary>
      internal ProfileSurfaceCoordinate(int setIndex, int profileIndex, int surfaceIndex, int coordinateIndex)
      {
         SetIndex = setIndex;
         ProfileIndex = profileIndex;
         SurfaceIndex = surfaceIndex;
         CoordinateIndex = coordinateIndex;
      }
   }

}
