/*
 * Reads the header row of an Excel worksheet into name, letter and number records, and looks up a
 * column's number by its header name. The list from LoadColumnHeaderData is the one
 * GetColumnNumber searches.
 */
using ClosedXML.Excel;
using System.Collections.Generic;

namespace GeotechDataManager
{
    public static class ColumnHeaderMapper
    {

        public static List<ColumnHeaderData> LoadColumnHeaderData(IXLWorksheet worksheet)
        {
            int column = 1;
            List<ColumnHeaderData> tempList = new List<ColumnHeaderData>();

            // The scan runs along row 1 from column A and stops at the first blank header cell.
            // Any headers to the right of a gap are never read.
            while (!string.IsNullOrWhiteSpace(worksheet.Cell(1, column).GetString())) //go until the end of the columns
            {
                string columnName = worksheet.Cell(1, column).GetString();
                int columnNumber = column;
                // The letter comes from the worksheet, so column 28 gives "AB".
                string columnLetter = worksheet.Column(column).ColumnLetter();
                ColumnHeaderData columnHeaderData = new ColumnHeaderData(columnName, columnLetter, columnNumber);

                tempList.Add(columnHeaderData);
                column++;
            }
            return tempList;
        }

        /// <summary>
        /// Searches in list order and compares names exactly, including case. With duplicate names
        /// the first match wins, and -1 means the name was not found.
        /// </summary>
        public static int GetColumnNumber(string columnName, List<ColumnHeaderData> columnHeaderList)
        {
            int columnNumber = -1;

            foreach (ColumnHeaderData columnHeader in columnHeaderList)
            {
                if (columnHeader.Name == columnName)
                {
                    columnNumber = columnHeader.Number;
                    break;
                }
            }

            return columnNumber;
        }

    }

    public class ColumnHeaderData
    {
        public string Name { get; set; } = "";
        public string Letter { get; set; } = "";
        public int Number { get; set; } = -1;

        public ColumnHeaderData(string name, string letter, int number)
        {
            Name = name;
            Letter = letter;
            Number = number;
        }
    }

}
