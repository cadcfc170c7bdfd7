// Stand-in for the host's COM enumerator of a cell library's cells (Bentley.Interop.MicroStationDGN.CellInformationEnumerator).
using System.Collections.Generic;

namespace Bentley.Interop.MicroStationDGN
{
    public class CellInformationEnumerator
    {
        private readonly List<CellInformation> cells = new List<CellInformation>();
        private int index = -1;

        internal void Add(CellInformation cell)
        {
            cells.Add(cell);
        }

        public CellInformation Current
        {
            get { return cells[index]; }
        }

        public bool MoveNext()
        {
            return ++index < cells.Count;
        }

        public void Reset()
        {
            index = -1;
        }
    }
}
