// Stand-in for the host's keeper of the search list's settings (Bentley.GeoCoordinatesNET.ISearchSettingsSaver): the
// column order and widths, read and saved as a whole.
namespace Bentley.GeoCoordinatesNET
{
    public interface ISearchSettingsSaver
    {
        void ReadState();
        void SaveState();
        int[] GetColumnOrder();
        int[] GetColumnWidths();
        void SaveColumnOrder(int[] columnOrder);
        void SaveColumnWidths(int[] columnWidths);
    }
}
