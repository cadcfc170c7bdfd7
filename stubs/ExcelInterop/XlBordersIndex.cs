// Stand-in for the spreadsheet program's enum XlBordersIndex (Microsoft.Office.Interop.Excel): a cell's border edges.
namespace Microsoft.Office.Interop.Excel
{
    public enum XlBordersIndex
    {
        xlEdgeLeft,
        xlEdgeTop,
        xlEdgeBottom,
        xlEdgeRight
    }
}
