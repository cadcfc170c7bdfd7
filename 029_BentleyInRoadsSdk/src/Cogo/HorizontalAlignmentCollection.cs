using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
   /// <summary>
   /// HorizontalAlignmentCollection class which represents the set of all horizontal
   /// alignments within a geometric project
   /// </summary>
   public partial class HorizontalAlignmentCollection : IEnumerable
   {
      private unsafe ALGproject* ProjectPointer;
      private List<HorizontalAlignment> Alignments;

      /// <summary>
      /// Deletes the specified alignment.
      /// </summary>
      /// <param name="alignment">The alignment to delete</param>
      public void Delete(HorizontalAlignment alignment)
      {
         unsafe
         {
            // Only the engine is updated; the cached Alignments list still holds the removed
            // alignment until it is rebuilt.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoRemoveHorizontalAlignment(ProjectPointer, alignment.UnmanagedPointer));
         }
      }

      /// <summary>
      /// Renames the specified alignment.
      /// </summary>
      /// <param name="alignment">The alignment</param>
      /// <param name="newName">The new name</param>
      /// <returns></returns>
      public int Rename(HorizontalAlignment alignment, string newName)
      {
         int status;
         unsafe
         {
            System.IntPtr ptrNew = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(newName);
            void* lpNew = ptrNew.ToPointer();

            // The status is returned as well as checked, but since CheckStandard comes first, only
            // a passing status is ever returned.
            status = InRoadsSDKPort.scadSDK_cogoRenameHorizontalAlignment(ProjectPointer, alignment.UnmanagedPointer, (char*)lpNew);
            // If this throws, the FreeHGlobal below is skipped and the name buffer leaks.
            Error.CheckStandard(status);
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrNew);
         }
         return status;
      }

      /// <summary>
      /// Sets the active alignment.
      /// </summary>
      public HorizontalAlignment Active
      {
         set
         {
            unsafe
            {
               // A null value throws NullReferenceException before the engine is called.
               Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoSetActiveHorizontalAlignment(value.UnmanagedPointer));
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
         // Enumerates the list built at construction or by the last UpdateAlignments, which can
         // differ from Count.
         return Alignments.GetEnumerator();
      }

      #endregion

      /// <summary>
      /// Gets the number of HorizontalAlignments in this collection.
      /// </summary>
      public int Count
      {
         get
         {
            unsafe
            {
               // Asks the engine live, so it can disagree with the cached list that the enumerator
               // walks.
               return InRoadsSDKPort.scadSDK_cogoCountNumberOfHorizontals(ProjectPointer);
            }
         }
      }

      /// <summary>
      /// Saves the specified collection of alignments into Land XML format file.
      /// </summary>
      /// <param name="filename">The file to save.</param>
      public void SaveToLandXmlFile(string filename)
      {
         unsafe
         {
            int count;
            ALGalign** alignmentList;
            System.IntPtr ptrname = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(filename);
            void* lpname = ptrname.ToPointer();

            // The list is rebuilt first so the export covers the alignments the project holds
            // right now.
            UpdateAlignments();
            int i;
            count = Alignments.Count;
            // Allocates count pointers of 4 bytes each; a count above 1073741823 would overflow
            // the shift, so the size becomes -1 (cast to uint) to make the allocation fail. For
            // example, 10 alignments need 40 bytes. The 4-byte size assumes 32-bit pointers.
            alignmentList = (Bentley.InRoads.Sdk.ALGalign**)InRoadsSDKPort.@new((uint)((count <= 1073741823) ? (count << 2) : -1));

            for (i = 0; i < count; i++)
            {
               alignmentList[i] = Alignments[i].UnmanagedPointer;
            }

            // If this throws, the pointer array and the file name buffer below are not freed.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoHorizontalAlignmentListToLandXML(ProjectPointer, alignmentList, count, (char*)lpname));

            InRoadsSDKPort.delete(alignmentList);
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrname);
         }
      }

      /// <summary>
      /// Builds a HorizontalAlignmentCollection from the given project
      /// </summary>
      /// <param name="parent">The project to iterate over</param>
      internal unsafe HorizontalAlignmentCollection(ALGproject* parent)
      {
         // The project pointer is held without a validity check; the methods that use it rely on
         // the engine to reject a stale one.
         ProjectPointer = parent;
         Alignments = new List<HorizontalAlignment>();
         UpdateAlignments();
      }

      internal unsafe ALGproject* UnmanagedProjectPointer
      {
         get
         {
            return ProjectPointer;
         }
      }
   }
}
