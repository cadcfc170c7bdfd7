// Stand-in for Autodesk.AutoCAD.Interop.AcadPreferencesDisplay: the display preferences (crosshair size in percent
// of the screen, kept as set).
namespace Autodesk.AutoCAD.Interop
{
    public class AcadPreferencesDisplay
    {
        internal AcadPreferencesDisplay() { }

        private int cursorSize = 5;
        public int CursorSize
        {
            get => cursorSize;
            set
            {
                if (value < 1 || value > 100) throw new System.ArgumentOutOfRangeException(nameof(value));
                cursorSize = value;
            }
        }
    }
}
