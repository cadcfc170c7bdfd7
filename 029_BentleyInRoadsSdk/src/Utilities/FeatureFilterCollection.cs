/*
 * Exposes the engine's feature filter names as a managed list and reads or sets the active filter
 * by name. The constructor fills the list once from a temporary engine filter list, so filters
 * added later appear only in a new collection. The active name goes straight through the engine on
 * each access.
 */
using System;
using System.Collections;
using Bentley.InRoads.Sdk.Common;
using System.Collections.Generic;

namespace Bentley.InRoads.Sdk.Utilities
{
   /// <summary>
   /// Exposes management of Feature Filters.
   /// </summary>
   public class FeatureFilterCollection : IEnumerable
   {
      private List<string> FeatureFilters;

      /// <summary>
      /// Gets the name of the active filter.
      /// </summary>
      public string Active
      {
         get
         {
            unsafe
            {
               // Copies the engine's null-terminated wide string into a new managed string.
               return new string(InRoadsSDKPort.scadSDK_featureFiltersGetActive());
            }

         }
         set
         {
            unsafe
            {
               // The name is copied into unmanaged UTF-16 memory for the call and freed once the
               // call returns.
               System.IntPtr ptrFilter = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(value);
               void* lpFilter = ptrFilter.ToPointer();
               InRoadsSDKPort.scadSDK_featureFiltersSetActive((char*)lpFilter);
               System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrFilter);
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
         return FeatureFilters.GetEnumerator();
      }

      #endregion

      /// <summary>
      /// Creates this instance.
      /// </summary>
      internal FeatureFilterCollection()
      {
         FeatureFilters = new List<string>();
         UpdateFeatureFilters();
      }

      /// <summary>
      /// Updates the feature filters.
      /// </summary>
      private void UpdateFeatureFilters()
      {
         // Emptying first stops names from an earlier fill from doubling up.
         FeatureFilters.Clear();

         unsafe
         {
            void* lpFilters = InRoadsSDKPort.scadSDK_featureFiltersCreate();

            // A null handle from the engine leaves the list empty.
            if (lpFilters != null)
            {
               // The engine is asked for the count on each pass of the loop.
               for (int i = 0; i < InRoadsSDKPort.scadSDK_featureFiltersCount(lpFilters); i++)
               {
                  string filterName = new string(InRoadsSDKPort.scadSDK_featureFiltersGetItem(lpFilters, i));
                  FeatureFilters.Add(filterName);
               }
               // Destroyed only after every name has been copied into a managed string.
               InRoadsSDKPort.scadSDK_featureFiltersDestroy(lpFilters);
            }
         }
      }
   }
}
