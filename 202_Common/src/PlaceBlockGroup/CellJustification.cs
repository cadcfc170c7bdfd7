/*
 * Reads the userJustificationCell setting and reports whether its lowercased text contains center
 * cell, downstream cell or upstream cell. Each property checks its own phrase.
 */
using System;
using System.Linq;

namespace PlaceBlockGroup
{
    public static class CellJustification
    {
        /// <summary>
        /// Numbers the positions as upstream 0, center 1 and downstream 2. The text checks below
        /// work without it.
        /// </summary>
        public enum CellPosition
        {
            Upstream=0,
            Center=1,
            Downstream=2
        }

        public static bool IsCenter
        {
            get
            {
                return Properties.Settings.Default.userJustificationCell.ToLower().Contains("center cell");
            }
        }

        public static bool IsDownStream
        {
            get
            {
                return Properties.Settings.Default.userJustificationCell.ToLower().Contains("downstream cell");
            }
        }

        public static bool IsUpStream
        {
            get
            {
                return Properties.Settings.Default.userJustificationCell.ToLower().Contains("upstream cell");
            }
        }
    }
}
