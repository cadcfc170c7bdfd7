/*
 * Pairs a display name with a numeric scale value.
 */
using System.Windows.Forms;

namespace CONNECTGeotechTools
{
    public class Scale
    {
        public string Name { get; set; }
        public double Value { get; set; }
        public Scale() { }
    }
}
