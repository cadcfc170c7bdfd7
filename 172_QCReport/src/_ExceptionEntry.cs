/*
 * Holds one parsed exception: its count, the count's text, description.
 */
using System;

namespace QCReport
{
    [Serializable]
    public class _ExceptionEntry
    {
        public int numEntries;
        public string numEntriesString;
        public string description;
    }
}
