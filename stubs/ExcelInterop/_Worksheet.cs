// Stand-in for the spreadsheet program's COM interface _Worksheet (Microsoft.Office.Interop.Excel).
namespace Microsoft.Office.Interop.Excel
{
    public interface _Worksheet
    {
        string Name { get; set; }
        Range Cells { get; }
        void Activate();
        void Copy(object Before, object After);
        Range get_Range(object Cell1, object Cell2);
        Range UsedRange { get; }
        SheetRange Range { get; }
        void Delete();
    }
}
