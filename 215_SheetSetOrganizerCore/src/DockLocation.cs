/*
 * Names a single dock side or floating; the values are sequential, so they do not combine as
 * flags.
 */
namespace SheetSetOrganizerCore
{
    public enum DockLocation : byte
    {
        Top=1,
        Left=2,
        Bottom=3,
        Right=4,
        Floating=5,
    }
}
