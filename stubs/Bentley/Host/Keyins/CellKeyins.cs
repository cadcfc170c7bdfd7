// Stand-in host key-ins for cells: "attach library <cell library>", "active cell <name>" ("active cell clear" empties
// it), "active scale [=] <factor>", "place cell [icon]" (a tool placing the active cell at each data point),
// "replace cells [extended]" (a tool: a data point picks a cell, a second accepts; the cell becomes the active cell, or
// with none active the library's cell of its own name), "delete element" (a tool: a data point picks an element, a
// second deletes it).
using System.Globalization;
using Bentley.Host.Tools;

namespace Bentley.Host.Keyins
{
    internal static class CellKeyins
    {
        [HostKeyin("attach library")]
        private static void AttachLibrary(string unparsed)
        {
            ActiveSettings.CellLibrary = System.IO.Path.GetFullPath(FileKeyins.Unquote(unparsed));
            HostRuntime.Print("Cell library attached: " + ActiveSettings.CellLibrary);
        }

        [HostKeyin("active cell")]
        private static void ActiveCell(string unparsed)
        {
            string name = FileKeyins.Unquote(unparsed);
            ActiveSettings.CellName = string.Equals(name, "clear", System.StringComparison.OrdinalIgnoreCase) ? string.Empty : name;
            HostRuntime.Print("Active cell: " + ActiveSettings.CellName);
        }

        [HostKeyin("active scale")]
        private static void ActiveScale(string unparsed)
        {
            ActiveSettings.Scale = double.Parse(unparsed.TrimStart('=', ' '), CultureInfo.InvariantCulture);
            HostRuntime.Print("Active scale: " + ActiveSettings.Scale.ToString(CultureInfo.InvariantCulture));
        }

        [HostKeyin("place cell")]
        private static void PlaceCell(string unparsed)
        {
            new PlaceActiveCellTool().InstallTool();
        }

        [HostKeyin("replace cells")]
        private static void ReplaceCells(string unparsed)
        {
            new ReplaceCellsTool().InstallTool();
        }

        [HostKeyin("delete element")]
        private static void DeleteElement(string unparsed)
        {
            new DeleteElementTool().InstallTool();
        }
    }
}
