/*
 * One configured key map type; ToString returns the display label, so list controls show it.
 */
using Bentley.Interop.MicroStationDGN;
using System.Windows.Forms;

namespace KeyMapPdf
{
    class KeyMapType
    {
        public string Code;
        public string Display;
        public string FederalCell;
        public string StandardCell;

        public override string ToString()
        {
            return this.Display;
        }
    }

}
