/*
 * Lists the vertical alignments attached to one horizontal alignment. Enumeration walks the
 * managed Alignments list filled by UpdateAlignments in the constructor. Count asks the native
 * side on every read. Delete does not touch that list, so the two can disagree after a removal.
 */
using System.Collections.Generic;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    public unsafe partial class VerticalAlignmentCollection : System.Collections.IEnumerable
    {

        public void Delete(VerticalAlignment alignment)
        {
            // Removal needs the project pointer as well as the alignment, and Alignments is left
            // unchanged.
            Error.CheckStandard(Module1.scadSDK_cogoRemoveVerticalAlignment(Project, alignment.UnmanagedPointer));
        }

        public VerticalAlignment Active
        {
            set
            {
                // This property is write-only, and only the alignment's own pointer is passed,
                // without the project.
                Error.CheckStandard(Module1.scadSDK_cogoSetActiveVerticalAlignment(value.UnmanagedPointer));
            }
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return Alignments.GetEnumerator();
        }

        public int Count
        {
            get
            {
                return Module1.scadSDK_cogoCountNumberOfVerticals(ParentHorizontalAlignment);
            }
        }

        #region constructors and internal objects
        internal VerticalAlignmentCollection(ALGproject* project,  ALGalign* pointer)
        {
            Project = project;
            ParentHorizontalAlignment = pointer;
            Alignments = new List<VerticalAlignment>();
            UpdateAlignments();
        }


        internal ALGalign* UnmanagedHorizontalPointer
        {
            get { return ParentHorizontalAlignment; }
        }

        private ALGalign* ParentHorizontalAlignment;
        List<VerticalAlignment> Alignments;

        #endregion

        private ALGproject* Project;
    }
}
