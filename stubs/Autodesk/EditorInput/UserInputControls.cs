// Stand-in for Autodesk.AutoCAD.EditorInput.UserInputControls: input flags of a jig prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    [System.Flags]
    public enum UserInputControls
    {
        Accept3dCoordinates = 0x80,
        NullResponseAccepted = 0x8,
        NoZeroResponseAccepted = 0x10,
        NoNegativeResponseAccepted = 0x40,
        GovernedByOrthoMode = 0x1,
        AcceptMouseUpAsPoint = 0x800,
    }
}
