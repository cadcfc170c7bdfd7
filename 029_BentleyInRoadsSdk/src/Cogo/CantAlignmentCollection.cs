/*
 * Holds the cant alignments of one alignment within a project: the constructor fills a managed
 * list through UpdateCollection, and enumeration walks that list. Count, Active and Remove go to
 * the engine directly instead.
 */
using System.Collections.Generic;
using System.Collections;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>Get a list of cant alignments in the project that match the 
    /// criteria provided in the filter.</summary>
    public partial class CantAlignmentCollection : IEnumerable
    {
        unsafe private ALGproject* Project;
        unsafe private ALGalign* Alignment;
        private List<CantAlignment> Alignments;

        /// <summary>Make this alignment the active cant alignment.</summary>
        public unsafe CantAlignment Active
        {
            set
            {
                ALGalign* alignment=value.UnmanagedPointer;
                Error.CheckStandard(CsMcdSSSDK.scadSDK_cogoSetActiveCantAlignment(alignment));
            }
        }
        /// <summary>
        /// Sends the project pointer with the cant alignment pointer to the engine; the managed
        /// list read by GetEnumerator is left as it was.
        /// </summary>
        public unsafe void Remove(CantAlignment cantAlignment)
        {
            Error.CheckStandard(CsMcdSSSDK.scadSDK_cogoRemoveCantAlignment(
                this.Project,cantAlignment.UnmanagedPointer));
        }
        public virtual IEnumerator GetEnumerator()
        {
            return Alignments.GetEnumerator();
        }
        /// <summary>
        /// Asked of the engine on each read, so it can differ from the number of items the list
        /// enumerates.
        /// </summary>
        public unsafe int Count{get{return CsMcdSSSDK.scadSDK_cogoCountNumberOfCantAlignments(this.Alignment);}}

        internal unsafe CantAlignmentCollection(ALGproject* project,ALGalign* alignment)
        {
            this.Project=project;
            this.Alignment=alignment;
            Alignments=new List<CantAlignment>();
            UpdateCollection();
        }

        internal unsafe ALGalign* UnmanagedPointer {get{return this.Alignment;}}
        internal unsafe ALGproject* UnmanagedProjectPointer {get{return this.Project;}}
    }
}
