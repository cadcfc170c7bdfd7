// Stand-in for the host commands' projection mode (Bentley.RalmeNo.CadSystem.ProjectMode; declared by no part), read
// from the command parameters; with it off, points are taken only from top or isometric views.
namespace Bentley.RalmeNo.CadSystem
{
    public enum ProjectMode
    {
        Off = 0,
    }
}
