using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.InRoads.Sdk.Cogo;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.CrossSection
{
   /// <summary>
   /// The top level container for all CrossSectionSets
   /// </summary>
   public partial class CrossSectionSetCollection : IEnumerable, IDisposable
   {
      /// <summary>
      /// The single instance is built during type initialization, so its constructor scans the
      /// engine before any caller can run SdkManager.Initialize.
      /// </summary>
      private static readonly CrossSectionSetCollection _Instance = new CrossSectionSetCollection();
      private HorizontalAlignment HorzMisavan = null;
      private int Count = 0;

      /// <summary>
      /// Set a horizontal alignment filter.
      /// </summary>
      /// <param name="horizontalAlignement">The horizontal alignement to use as a filter</param>
      public void SetHorizontalAlignmentFilter(HorizontalAlignment horizontalAlignement)
      {
         HorzMisavan = horizontalAlignement;
         // Count is recomputed straight away, so the filter applies to the next enumeration
         // without another call.
         RescanCrossSectionSets();
      }

      public void ClearHorizontalAlignmentFilter()
      {
         HorzMisavan = null;
         RescanCrossSectionSets();
      }

      /// <summary>
      /// Gets the enumerator.
      /// </summary>
      /// <returns>The collection enumerator</returns>
      public virtual IEnumerator GetEnumerator()
      {
        // Count is refreshed before the enumerator is built, so each enumeration sees the engine's
        // current number of sets.
        RescanCrossSectionSets();
        // The enumerator holds only a copy of the count; sets added or removed during a walk are
        // not reflected.
        return new CrossSectionSetCollectionEnum(Count);
      }

      /// <summary>
      /// Gets the singleton instance.
      /// </summary>
      internal static CrossSectionSetCollection Instance
      {
        get
        {
          return CrossSectionSetCollection._Instance;
        }
      }

      /// <summary>
      /// Builds this instance.
      /// </summary>
      internal CrossSectionSetCollection()
      {
          HorzMisavan = null;
          RescanCrossSectionSets();
      }

      protected virtual void Dispose(bool disposing)
      {
         if (disposing)
         {
            // The engine's cross-section set storage is freed here and the singleton stays
            // reachable, so using the collection after Dispose depends on the engine coping with
            // freed sets.
            Error.CheckStandard(Sdk.InRoadsSDKPort.scadSDK_xsectionSetsFree());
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
   /// The collection of cross section sets
   /// </summary>
   public class CrossSectionSetCollectionEnum : IEnumerator
   {
      private int Count = 0;
      private int CurrentSetIndex = 0;

      /// <summary>
      /// Moves to the next set in the collection
      /// </summary>
      /// <returns>Whether the process succeeded</returns>
      public virtual bool MoveNext()
      {
         // Index starts at -1, so the first call moves to 0; with a count of 0 the first call
         // returns false.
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
      /// Gets the current CrossSectionSet.
      /// </summary>
      public virtual object Current
      {
         get
         {
            // Before the first MoveNext or past the end, Current throws rather than building a set
            // with an out-of-range index.
            if (CurrentSetIndex >= 0 && CurrentSetIndex < Count)
            {
               // A new CrossSectionSet is built on every read, so two reads of Current give two
               // distinct objects for the same index.
               return new CrossSectionSet(CurrentSetIndex);
            }
            throw new InvalidOperationException();
         }
      }

      internal CrossSectionSetCollectionEnum(int count)
      {
         Count = count;
         CurrentSetIndex = -1;
      }
   }

   /// <summary>
   /// A collection of cross section surface coordinate indices
   /// </summary>
   public class CrossSectionSurfaceCoordinate
   {
      private int SetIndex;
      private int SectionIndex;
      private int SurfaceIndex;
      private int CoordinateIndex;

      /// <summary>
      /// Holds only the four indices; the coordinate values stay in the engine and are looked up by
      /// these indices.
      /// </summary>
      internal CrossSectionSurfaceCoordinate(int setIndex, int sectionIndex, int surfaceIndex, int coordinateIndex)
      {
         SetIndex = setIndex;
         SectionIndex = sectionIndex;
         SurfaceIndex = surfaceIndex;
         CoordinateIndex = coordinateIndex;
      }
   }
}
