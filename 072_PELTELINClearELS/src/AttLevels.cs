/*
 * Holds one level's name and, for views 1–8 at indexes 0–7, whether each view was open and whether
 * it showed the level.
 */
using Bentley.Interop.MicroStationDGN;

namespace PELTELIN.ClearELS
{
    public class AttLevels
    {
        public bool[] DisplayFlag { get; set; }
        public bool[] ViewIsOpen { get; set; }
        public string Name { get; set; }

        public AttLevels()
        {
            DisplayFlag = new bool[8];
            ViewIsOpen = new bool[8];
        }
    }
}
