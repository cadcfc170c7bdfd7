// Stand-in for iText 7's iText.Layout (Document, Table, Cell, Paragraph, and the alignment and
// unit properties): the members the parts call. The table is drawn through iTextSharp.LGPLv2.Core
// as a real PDF when the document closes.
using System;
using System.Collections.Generic;
using System.IO;
using iText.Kernel.Font;
using iText.Kernel.Geom;
using iText.Kernel.Pdf;
using iText.Layout.Element;
using iText.Layout.Properties;
using ITS = iTextSharp.text;
using ITSPdf = iTextSharp.text.pdf;

namespace iText.Layout.Properties
{
    public enum HorizontalAlignment { LEFT, CENTER, RIGHT }
    public enum VerticalAlignment { TOP, MIDDLE, BOTTOM }
    public enum TextAlignment { LEFT, CENTER, RIGHT, JUSTIFIED, JUSTIFIED_ALL }

    /// <summary>A length in points or a percentage.</summary>
    public class UnitValue
    {
        private UnitValue(bool percent, float value)
        {
            IsPercent = percent;
            Value = value;
        }

        public bool IsPercent { get; }
        public float Value { get; }

        /// <summary>Column widths as shares of the table width, in the given proportions.</summary>
        public static UnitValue[] CreatePercentArray(float[] columnWidths)
        {
            float sum = 0;
            foreach (float w in columnWidths)
                sum += w;
            var result = new UnitValue[columnWidths.Length];
            for (int i = 0; i < columnWidths.Length; i++)
                result[i] = new UnitValue(true, sum == 0 ? 0 : columnWidths[i] * 100f / sum);
            return result;
        }
    }
}

namespace iText.Layout.Element
{
    public interface IBlockElement { }

    public class Paragraph : IBlockElement
    {
        public Paragraph(string text)
        {
            Text = text ?? string.Empty;
        }

        internal string Text { get; }
    }

    public class Cell
    {
        public Cell() : this(1, 1) { }

        public Cell(int rowspan, int colspan)
        {
            Rowspan = rowspan;
            Colspan = colspan;
        }

        internal int Rowspan { get; }
        internal int Colspan { get; }
        internal List<Paragraph> Paragraphs { get; } = new List<Paragraph>();
        internal PdfFont Font { get; private set; }
        internal float FontSize { get; private set; } = 12;
        internal HorizontalAlignment? Horizontal { get; private set; }
        internal VerticalAlignment? Vertical { get; private set; }
        internal TextAlignment? Text { get; private set; }
        internal bool KeepTogether { get; private set; }

        public Cell Add(Paragraph element) { Paragraphs.Add(element); return this; }
        public Cell SetFont(PdfFont font) { Font = font; return this; }
        public Cell SetFontSize(float fontSize) { FontSize = fontSize; return this; }
        public Cell SetHorizontalAlignment(HorizontalAlignment alignment) { Horizontal = alignment; return this; }
        public Cell SetVerticalAlignment(VerticalAlignment alignment) { Vertical = alignment; return this; }
        public Cell SetTextAlignment(TextAlignment alignment) { Text = alignment; return this; }
        /// <summary>
        /// Keep-together on a cell is stored but never read when the cell is drawn, so it has no
        /// effect in this stub, unlike iText 7, where it asks the layout to keep the element on one
        /// page.
        /// </summary>
        public Cell SetKeepTogether(bool keepTogether) { KeepTogether = keepTogether; return this; }

        internal ITSPdf.PdfPCell ToPdfPCell()
        {
            ITS.Font font = Font != null ? new ITS.Font(Font.BaseFont, FontSize) : new ITS.Font(ITS.Font.HELVETICA, FontSize);
            var phrase = new ITS.Phrase();
            for (int i = 0; i < Paragraphs.Count; i++)
                phrase.Add(new ITS.Chunk((i > 0 ? "\n" : "") + Paragraphs[i].Text, font));
            var cell = new ITSPdf.PdfPCell(phrase) { Rowspan = Rowspan, Colspan = Colspan };
            // Text alignment places the text inside the cell, as the horizontal one does in iTextSharp.
            switch (Text ?? TextAlignment.LEFT)
            {
                case TextAlignment.CENTER: cell.HorizontalAlignment = ITS.Element.ALIGN_CENTER; break;
                case TextAlignment.RIGHT: cell.HorizontalAlignment = ITS.Element.ALIGN_RIGHT; break;
                case TextAlignment.JUSTIFIED:
                // JUSTIFIED_ALL draws the same as JUSTIFIED here, so a cell's last line stays
                // unjustified, while iText 7 justifies the last line too for JUSTIFIED_ALL.
                case TextAlignment.JUSTIFIED_ALL: cell.HorizontalAlignment = ITS.Element.ALIGN_JUSTIFIED; break;
                default: cell.HorizontalAlignment = ITS.Element.ALIGN_LEFT; break;
            }
            switch (Vertical ?? VerticalAlignment.TOP)
            {
                case VerticalAlignment.MIDDLE: cell.VerticalAlignment = ITS.Element.ALIGN_MIDDLE; break;
                case VerticalAlignment.BOTTOM: cell.VerticalAlignment = ITS.Element.ALIGN_BOTTOM; break;
                default: cell.VerticalAlignment = ITS.Element.ALIGN_TOP; break;
            }
            return cell;
        }
    }

    public class Table : IBlockElement
    {
        private readonly UnitValue[] columnWidths;

        public Table(UnitValue[] columnWidths)
        {
            if (columnWidths == null || columnWidths.Length == 0)
                throw new ArgumentException("A table needs at least one column.", nameof(columnWidths));
            this.columnWidths = columnWidths;
        }

        internal List<Cell> HeaderCells { get; } = new List<Cell>();
        internal List<Cell> Cells { get; } = new List<Cell>();
        internal bool KeepTogether { get; private set; }
        internal bool FullWidth { get; private set; }

        public Table SetKeepTogether(bool keepTogether) { KeepTogether = keepTogether; return this; }
        public Table UseAllAvailableWidth() { FullWidth = true; return this; }
        public Table AddHeaderCell(Cell headerCell) { HeaderCells.Add(headerCell); return this; }
        public Table AddCell(Cell cell) { Cells.Add(cell); return this; }

        internal ITSPdf.PdfPTable ToPdfPTable()
        {
            var widths = new float[columnWidths.Length];
            for (int i = 0; i < widths.Length; i++)
                widths[i] = columnWidths[i].Value;
            // The table always spans 100 percent of the width between the margins, whether or not
            // UseAllAvailableWidth was called, unlike iText 7, where that call is what sets the
            // table width to 100 percent.
            var table = new ITSPdf.PdfPTable(widths) { WidthPercentage = 100, KeepTogether = KeepTogether };
            foreach (var cell in HeaderCells)
                table.AddCell(cell.ToPdfPCell());
            // The rows the header cells filled repeat at the top of every page.
            table.HeaderRows = table.Rows.Count;
            foreach (var cell in Cells)
                table.AddCell(cell.ToPdfPCell());
            table.CompleteRow();
            return table;
        }
    }
}

namespace iText.Layout
{
    /// <summary>Lays out block elements on the pages of a PdfDocument, written when closed.</summary>
    public class Document
    {
        private readonly PdfDocument pdfDocument;
        private readonly PageSize pageSize;
        private readonly List<IBlockElement> elements = new List<IBlockElement>();
        private float top = 36, right = 36, bottom = 36, left = 36;

        public Document(PdfDocument pdfDoc, PageSize pageSize)
        {
            pdfDocument = pdfDoc;
            this.pageSize = pageSize;
            pdfDoc.LayoutRenderer = Render;
        }

        public void SetMargins(float topMargin, float rightMargin, float bottomMargin, float leftMargin)
        {
            top = topMargin; right = rightMargin; bottom = bottomMargin; left = leftMargin;
        }

        public Document Add(IBlockElement element)
        {
            elements.Add(element);
            return this;
        }

        public void Close()
        {
            pdfDocument.Close();
        }

        private void Render(Stream output)
        {
            var document = new ITS.Document(pageSize.ToRectangle(), left, right, top, bottom);
            ITSPdf.PdfWriter.GetInstance(document, output);
            document.Open();
            if (elements.Count == 0)
                document.Add(new ITS.Paragraph(" "));
            foreach (var element in elements)
            {
                if (element is Table t)
                    document.Add(t.ToPdfPTable());
                else if (element is Paragraph p)
                    document.Add(new ITS.Paragraph(p.Text));
            }
            document.Close();
        }
    }
}
