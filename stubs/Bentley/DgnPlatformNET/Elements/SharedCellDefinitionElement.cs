// Stand-in for the host's shared cell definition (Bentley.DgnPlatformNET.Elements.SharedCellDefinitionElement): a cell
// name shared cells of the file are placed from.
namespace Bentley.DgnPlatformNET.Elements
{
    public class SharedCellDefinitionElement
    {
        internal SharedCellDefinitionElement(string cellName)
        {
            CellName = cellName;
        }

        public string CellName { get; }
    }
}
