/*
 * Holds one spreadsheet cell's text, row and column, sizes, font, number format, rotation, four
 * border line types and alignments as public fields, along with scale factors and padding; it has
 * no logic of its own.
 */
namespace App.LinkedFiles.ExcelFile
{
    public class CCell
    {
        public double Width = 0; 
        public double Height = 0; 
        public string Value = "";
        public double MergedWidth = 0; 
        public double MergedHeight = 0; 
        public int Row = 0; 
        public int Col = 0;
        public double FontSize = 0;
        public string FontName = "";
        public bool IsFontBold = false;
        public bool IsFontItalic = false;
        public bool IsNumber = false;
        public string NumberFormat = "";
        public double TextRotation = 0;
        public LineType RightLine = LineType.Normal;
        public LineType LeftLine = LineType.Normal;
        public LineType TopLine = LineType.Normal;
        public LineType BottomLine = LineType.Normal;
        public TextAlign HorizontalTextAlignment = TextAlign.Center;
        public TextAlign VerticalTextAlignment = TextAlign.Center;

        /// <summary>
        /// These scale values start at 1, except TextSizeFactor at 0.0833 and CellPadding at 2.
        /// </summary>
        public double ExcelUnitFactor = 1;
        public double TextSizeFactor = 0.0833;
        public double ColumnWidthFactor = 1;
        public double RowHeightFactor = 1;
        public double CellPadding = 2;

        /// <summary>
        /// Starts as null, so any reader must check it before indexing.
        /// </summary>
        public CCell[,] MergedCells = null;
    }
}
