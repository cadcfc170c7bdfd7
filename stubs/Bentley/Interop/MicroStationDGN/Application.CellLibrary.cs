// Stand-in for the host's COM application object (Bentley.Interop.MicroStationDGN.Application): the attached cell
// library (Bentley.Host.ActiveSettings.CellLibrary, set by the host key-in "attach library"): detaching it, whether one is attached,
// and its cells (the library's models).
using System.IO;


namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public void DetachCellLibrary()
        {
            Bentley.Host.ActiveSettings.CellLibrary = string.Empty;
        }

        /// <summary>Whether a cell library that exists is attached.</summary>
        public bool IsCellLibraryAttached
        {
            get { return !string.IsNullOrEmpty(Bentley.Host.ActiveSettings.CellLibrary) && File.Exists(Bentley.Host.ActiveSettings.CellLibrary); }
        }

        /// <summary>
        /// The attached library's cells (none with no library). The stand-in's library cells are all of one kind, so the
        /// two choices of kind the host takes select nothing here.
        /// </summary>
        public CellInformationEnumerator GetCellInformationEnumerator(bool IncludeKind1 = true, bool IncludeKind2 = true)
        {
            CellInformationEnumerator cells = new CellInformationEnumerator();
            if (IsCellLibraryAttached)
                foreach (Bentley.Host.ModelData model in Bentley.Host.DesignFileFormat.Load(Bentley.Host.ActiveSettings.CellLibrary).Models)
                    cells.Add(new CellInformation(model.Name));
            return cells;
        }
    }
}
