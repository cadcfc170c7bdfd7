// Stand-in for the host's COM enter-data field of a text (Bentley.Interop.MicroStationDGN.DataEntryRegion): where a run
// of the host's field character ('_') starts in the text (from 0) and how long it is.
using System.Collections.Generic;

namespace Bentley.Interop.MicroStationDGN
{
    public struct DataEntryRegion
    {
        public int Start;
        public int Length;

        /// <summary>The text's fields, in order.</summary>
        internal static List<DataEntryRegion> Find(string text)
        {
            List<DataEntryRegion> regions = new List<DataEntryRegion>();
            for (int i = 0; text != null && i < text.Length; i++)
            {
                if (text[i] != '_')
                    continue;
                int start = i;
                while (i < text.Length && text[i] == '_')
                    i++;
                regions.Add(new DataEntryRegion { Start = start, Length = i - start });
            }
            return regions;
        }
    }
}
