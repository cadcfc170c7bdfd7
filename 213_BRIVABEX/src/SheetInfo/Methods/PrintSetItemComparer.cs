/*
 * Orders print set items by Name using string CompareTo, placing null items before non-null ones
 * and treating two nulls as equal.
 */
using System;
using System.Collections.Generic;

namespace BRIVABEX.SheetInfo.Methods
{
    public class PrintSetItemComparer :
        System.Collections.Generic.IComparer<Bentley.MicroStation.Print.IPrintSetItem>
    {
        public int Compare(
            Bentley.MicroStation.Print.IPrintSetItem x, Bentley.MicroStation.Print.IPrintSetItem y)
        {
            if (x == null && y == null) { return 0; }
            if (x == null) { return -1; }
            if (y == null) { return 1; }

            return x.Name.CompareTo(y.Name);
        }
    }
}
