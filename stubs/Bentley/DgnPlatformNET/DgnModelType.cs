// Stand-in for the host's model kinds (Bentley.DgnPlatformNET.DgnModelType).
namespace Bentley.DgnPlatformNET
{
    public enum DgnModelType
    {
        Normal,
        Sheet,
        Drawing,
    }
}
