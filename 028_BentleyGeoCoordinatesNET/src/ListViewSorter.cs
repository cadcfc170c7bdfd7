/*
 * Sorts the rows of a WinForms ListView by whichever column header the user clicks, flipping
 * between ascending and descending on repeated clicks of the same column. The constructor
 * subscribes to the list's ColumnClick event, which passes the column index through Sort(int) to
 * Sort(int, SortOrder). That method updates the header icons, stores the column and order in
 * fields that Compare also reads, and installs this object as the list's item sorter. The list
 * then calls Compare on pairs of rows, and Compare uses those fields to pick each row's cell text
 * and the sort direction.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace Bentley.GeoCoordinatesNET
    {
    /// <summary>
    /// A variation of the MS "Consolidated ListView and Column Sorter" sample
    /// which provides  proper numerical sorting when sorting by the
    /// ZoneCount column.
    /// </summary>
    public partial class ListViewSorter : IComparer
        {
        /// <summary>
        /// Index of the sub-item column being sorted; it is -1 until the first Sort call.
        /// </summary>
        int            m_column;
        SortOrder      m_sortOrder;
        ListView       m_list;

        public ListViewSorter (ListView list)
            {
            m_column    = -1;
            m_sortOrder = SortOrder.None;
            m_list      = list;

            list.ColumnClick += new ColumnClickEventHandler (ColumnClick);
            }

        public int Column
            {
            get
                {
                return m_column;
                }
            }

        public SortOrder SortOrder
            {
            get
                {
                return m_sortOrder;
                }
            }

        public virtual int Compare (Object lhs, Object rhs)
            {
            ListViewItem item1;
            ListViewItem item2;
            ListViewItem.ListViewSubItemCollection subItems1;
            ListViewItem.ListViewSubItemCollection subItems2;
            int column;
            string       text1;
            string       text2;
            int          diff;

            item1 = lhs as ListViewItem;
            if (null == item1)
                return 0;

            item2 = rhs as ListViewItem;
            if (null == item2)
                return 0;

            subItems1 = item1.SubItems;
            subItems2 = item2.SubItems;
            column    = m_column;
            if (subItems1.Count > column)
                text1 = subItems1[ column ].Text;
            else
                text1 = String.Empty;

            column = m_column;
            if (subItems2.Count > column)
                text2 = subItems2[ column ].Text;
            else
                text2 = String.Empty;

            // The column-specific rules apply only when both cells have text; otherwise CompareTo
            // places an empty cell before any non-empty one, and two empty cells compare equal.
            if ((text1.Length > 0) && (text2.Length > 0))
                {
                if (4 == m_column)
                    {
                    /*
                    ** Guaranteeing clean, numerical
                    ** data
                    ** means either a hard coded check for a specific column, or
                    ** overhead with some sort of initialization registering
                    ** which columns are just numbers.  **For this sample it's
                    ** assumed that the ZoneCount column (index == 4) is the
                    ** only numerical column.**
                    */
                    int count1;
                    int count2;

                    // count1 holds the second item's value and count2 the first's, so diff is
                    // first minus second; for "1,200" and "35", NumberStyles.Number accepts the
                    // separator and diff is 1165, which puts the first item after the second when
                    // ascending.
                    count1 = int.Parse( text2, System.Globalization.NumberStyles.Number );
                    count2 = int.Parse( text1, System.Globalization.NumberStyles.Number );
                    diff = count2 - count1;
                    }
                else
                    diff = String.Compare (text1, text2, true);

                }
            else
                diff = (text1.CompareTo (text2));

            // Any order other than Ascending, including None, reverses the sign.
            return (SortOrder.Ascending == m_sortOrder) ? diff : -diff;
            }

        public void Sort (int column, SortOrder order)
            {
            /*
            ** Reset the sort column back to no sort image if valid and
            ** different.
            */
            int prevSort = m_column;

            if (column != prevSort)
                {
                ShowHeaderIcon (prevSort, SortOrder.None);
                }

            ShowHeaderIcon (column, order);

            // Column and order are stored before the sorter is attached, because assigning
            // ListViewItemSorter makes the ListView sort at once, and Compare reads these fields.
            m_column    = column;
            m_sortOrder = order;

            if (SortOrder.None != order)
                {
                // Once this object is the sorter, it is not assigned again; Sort is called instead
                // to re-sort with the new settings. None detaches the sorter and leaves the
                // current row order.
                if (null == m_list.ListViewItemSorter)
                    m_list.ListViewItemSorter = this;
                else
                    m_list.Sort();
                }
            else
                m_list.ListViewItemSorter = null;
            }

        public void Sort (int column)
            {
            SortOrder sortOrder = SortOrder.Ascending;

            // Clicking the same column again flips the order, so Descending or None becomes
            // Ascending and Ascending becomes Descending; a new column always starts Ascending.
            if (column == m_column)
                {
                SortOrder temp;

                if (m_sortOrder != SortOrder.Ascending)
                    temp = SortOrder.Ascending;
                else
                    temp = SortOrder.Descending;

                sortOrder = temp;
                }

            Sort (column, sortOrder);
            }

        private void ColumnClick (object sender,
                                  ColumnClickEventArgs e)
            {
            Sort (e.Column);
            }

        }
    }
