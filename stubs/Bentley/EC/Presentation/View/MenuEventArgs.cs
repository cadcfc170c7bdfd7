// Stand-in for the host's notice that a grid menu is about to open (Bentley.EC.Presentation.View.MenuEventArgs): the menu
// (its items can be changed) and the cell or column it is for.
using System;
using System.Windows.Forms;

namespace Bentley.EC.Presentation.View
{
    public class MenuEventArgs : EventArgs
    {
        public MenuEventArgs(ContextMenuStrip contextMenu, int rowIndex, int columnIndex)
        {
            ContextMenu = contextMenu;
            RowIndex = rowIndex;
            ColumnIndex = columnIndex;
        }

        public ContextMenuStrip ContextMenu { get; }

        public int RowIndex { get; }

        public int ColumnIndex { get; }
    }
}
