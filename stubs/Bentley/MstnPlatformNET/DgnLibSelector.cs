// Stand-in for the host's DGN library kinds (Bentley.MstnPlatformNET.DgnLibSelector) the parts iterate with
// DgnLibIterator: 160 and 202 name the type under this namespace, 190 names it with both platform namespaces imported.
// The stand-in's iterator walks MS_DGNLIBLIST for each kind.
namespace Bentley.MstnPlatformNET
{
    public enum DgnLibSelector
    {
        TextStyles,
        DimStyles,
        Open,
        /// <summary>Only the libraries the user selected as active (099's label text styles).</summary>
        ExclusiveActiveSelectedLibraries,
        ElementStyles,
        DesignFilePurpose,
        /// <summary>Libraries of item types (194).</summary>
        ItemType,
    }
}
