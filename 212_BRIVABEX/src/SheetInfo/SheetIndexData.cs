namespace SheetInfo
{
    /// <summary>
    /// One row of the sheet index: a sheet title and the first and last sheet number of the run of adjacent sheets
    /// that share it (SingleSheetIndex fills and exports these).
    /// </summary>
    public class SheetIndexData
    {
        public string sheetTitle { get; set; }
        public string firstSheetNumber { get; set; }
        public string endSheetNumber { get; set; }
    }
}
