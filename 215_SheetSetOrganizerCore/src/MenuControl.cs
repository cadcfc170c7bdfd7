using System;
using System.Collections.Generic;
using System.Drawing;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// The drawn column chooser that UserControlMenu shows: one row a grid column (a check box and the column's
    /// header text), then the commands "Select All", "Select Default" and "Save As Default". Mouse moves light up
    /// the row under the pointer; a mouse down reports the row (HitIndex) or the command (CheckAll, SelectDefault,
    /// Save) it hit.
    /// </summary>
    public class MenuControl
    {
        /// <summary>The columns "Select Default" shows (those the column selector makes visible).</summary>
        private static readonly string[] DefaultColumns =
        {
            "SheetNumber", "SheetTitle", "ComponentName", "AllowPlotting", "Signed", "FPID1", "County1",
            "PlotFilePath", "PlotFileCreateDateStr", "PlotFileModifiedDateStr",
        };

        private const int RowHeight = 18, CheckSize = 12, Margin = 4;
        private static readonly string[] Commands = { "Select All", "Select Default", "Save As Default" };

        private readonly List<string> names = new List<string>();
        private readonly List<string> texts = new List<string>();
        private readonly List<bool> checkedStates = new List<bool>();
        private readonly Font font = SystemFonts.MenuFont;
        private int hoverRow = -1;

        public int Width { get; private set; }
        public int Height { get; private set; }

        /// <summary>The column row the last mouse down hit (-1 for none).</summary>
        public int HitIndex { get; private set; } = -1;
        public bool CheckAll { get; private set; }
        public bool SelectDefault { get; private set; }
        public bool Save { get; private set; }

        private int RowCount => names.Count + 1 + Commands.Length;

        public void Add(string name, string headerText, bool visible)
        {
            names.Add(name);
            texts.Add(string.IsNullOrEmpty(headerText) ? name : headerText);
            checkedStates.Add(visible);
        }

        /// <summary>Measures the rows: the widest text gives the width.</summary>
        public void Prepare(Graphics g)
        {
            float widest = 0;
            foreach (string text in texts) widest = Math.Max(widest, g.MeasureString(text, font).Width);
            foreach (string text in Commands) widest = Math.Max(widest, g.MeasureString(text, font).Width);
            Width = (int)Math.Ceiling(widest) + CheckSize + 3 * Margin;
            Height = RowCount * RowHeight;
        }

        /// <summary>The row at a point: a column row, names.Count for the separator, then the commands.</summary>
        private int RowAt(int x, int y)
        {
            if (x < 0 || x >= Width || y < 0) return -1;
            int row = y / RowHeight;
            return row < RowCount ? row : -1;
        }

        public bool HitTestMouseMove(int x, int y)
        {
            int row = RowAt(x, y);
            if (row == names.Count) row = -1;
            if (row == hoverRow) return false;
            hoverRow = row;
            return true;
        }

        public bool HitTestMouseDown(int x, int y)
        {
            int row = RowAt(x, y);
            HitIndex = row >= 0 && row < names.Count ? row : -1;
            int command = row - names.Count - 1;
            CheckAll = command == 0;
            SelectDefault = command == 1;
            Save = command == 2;
            return HitIndex != -1 || CheckAll || SelectDefault || Save;
        }

        public bool ChangeChecked(int index, Graphics g)
        {
            checkedStates[index] = !checkedStates[index];
            Draw(g);
            return checkedStates[index];
        }

        public void SelectAllColumns(Graphics g)
        {
            for (int i = 0; i < checkedStates.Count; i++) checkedStates[i] = true;
            Draw(g);
        }

        public void SelectDefaultColumns(Graphics g)
        {
            for (int i = 0; i < checkedStates.Count; i++) checkedStates[i] = Array.IndexOf(DefaultColumns, names[i]) >= 0;
            Draw(g);
        }

        /// <summary>The shown columns are the default now (the menu's owner has saved them).</summary>
        public void SaveAsDefault(Graphics g) => Draw(g);

        public void Draw(Graphics g)
        {
            g.FillRectangle(SystemBrushes.Menu, 0, 0, Width, Height);
            for (int row = 0; row < RowCount; row++)
            {
                int top = row * RowHeight;
                if (row == names.Count)
                {
                    g.DrawLine(SystemPens.ControlDark, Margin, top + RowHeight / 2, Width - Margin, top + RowHeight / 2);
                    continue;
                }
                if (row == hoverRow) g.FillRectangle(SystemBrushes.Highlight, 0, top, Width, RowHeight);
                Brush textBrush = row == hoverRow ? SystemBrushes.HighlightText : SystemBrushes.MenuText;
                if (row < names.Count)
                {
                    Rectangle box = new Rectangle(Margin, top + (RowHeight - CheckSize) / 2, CheckSize, CheckSize);
                    g.FillRectangle(SystemBrushes.Window, box);
                    g.DrawRectangle(SystemPens.ControlDark, box);
                    if (checkedStates[row])
                        g.DrawLines(SystemPens.ControlText, new[] { new Point(box.Left + 2, box.Top + 6), new Point(box.Left + 5, box.Bottom - 3), new Point(box.Right - 2, box.Top + 2) });
                    g.DrawString(texts[row], font, textBrush, 2 * Margin + CheckSize, top + 2);
                }
                else
                {
                    g.DrawString(Commands[row - names.Count - 1], font, textBrush, 2 * Margin + CheckSize, top + 2);
                }
            }
        }
    }
}
