// Stand-in for the host's listing of the cells in the attached cell libraries (Bentley.MstnPlatformNET.CellLibraryCollection):
// the stand-in host attaches one library (ActiveSettings.CellLibrary, "attach library"); its models are the cells. No library
// attached (or no file there): no cells.
using System.Collections;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public class CellLibraryCollection : IEnumerable<CellLibraryInfo>
    {
        private readonly CellLibraryOptions options;

        public CellLibraryCollection(CellLibraryOptions options)
        {
            this.options = options;
        }

        public IEnumerator<CellLibraryInfo> GetEnumerator()
        {
            string path = ActiveSettings.CellLibrary;
            if (string.IsNullOrEmpty(path) || !System.IO.File.Exists(path))
                yield break;
            DesignData library = DesignFileFormat.Load(path);
            DgnFile file = new DgnFile(library);
            foreach (ModelData cell in library.Models)
                yield return new CellLibraryInfo(cell.Name, file);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
