// Stand-in for the host's cell library filter flags (Bentley.MstnPlatformNET.CellLibraryOptions) a CellLibraryCollection is
// made with. The stand-in host has one attached library of one format, so the flags are kept but select nothing more.
namespace Bentley.MstnPlatformNET
{
    [System.Flags]
    public enum CellLibraryOptions
    {
        None = 0,
        FileFormat = 1,
        Type2 = 2,
        FileFormatV8 = 4,
        ModifyFirst = 8,
        ModifyUnloaded = 16,
        ModifyUnloadedReference = 32,
    }
}
