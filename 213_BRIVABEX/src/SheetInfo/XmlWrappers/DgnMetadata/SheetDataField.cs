/*
 * Holds one named sheet data field and its text lines, sized by the constructor. A size of zero or
 * less leaves TextLines null. Size 2 sets MaxNodeCount to 3, and any other size leaves it at 1.
 * Each line starts empty, marked not found, not ad hoc and not read-only.
 */
using System.Windows.Forms;


namespace BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata
{
    /// <summary>
    /// Purpose:  Auxiliary struct to hold the xml metadocument data for a SheetDataField.
    /// </summary>
    internal struct SheetDataField
    {
        internal string Name;
        internal bool ReferenceFile;
        internal SheetDataFieldTextLine[] TextLines;

        internal int MaxNodeCount;  // Moved here from xml_wrapper...

        /// <summary>
        /// As a struct, a default instance skips this constructor, so it has a null Name, null
        /// TextLines and MaxNodeCount 0.
        /// </summary>
        internal SheetDataField(string name, int size)
        {
            this.Name = name;


            this.ReferenceFile = false;
            this.MaxNodeCount = 1;

            if ((size <= 0))
            {
                this.TextLines = null;
                return;
            }

            if ((size == 2))
            {
                this.MaxNodeCount = 3;
            }

            // Allocate and initialize...
            //
            this.TextLines = new SheetDataFieldTextLine[size];
            // Each element gets its own new instance before its fields are set.
            for (int i = 0; (i < size); i = (i + 1))
            {
                this.TextLines[i] = new SheetDataFieldTextLine();
                this.TextLines[i].Text = "";
                this.TextLines[i].TextNotFound = true;
                this.TextLines[i].AdHoc = false;
                this.TextLines[i].ReadOnly = false;
            }
        }
    }
}
