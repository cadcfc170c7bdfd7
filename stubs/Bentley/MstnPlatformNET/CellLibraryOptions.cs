// Stand-in for the host's cell library filter flags (Bentley.MstnPlatformNET.CellLibraryOptions) a CellLibraryCollection is
// made with. The stand-in host has one attached library of one format, so the flags are kept but select nothing more.
namespace Bentley.MstnPlatformNET
{
    [System.Flags]
    public enum CellLibraryOptions
    {
        None = 0,
        /// <summary>3D cells and parametric cells too (099's settings panel; the stand-in's library holds one kind).</summary>
        Include3d = 64,
        IncludeParametric = 128,
        FileFormat = 1,
        Type2 = 2,
        FileFormatV8 = 4,
        ModifyFirst = 8,
        ModifyUnloaded = 16,
        ModifyUnloadedReference = 32,
    }
}
