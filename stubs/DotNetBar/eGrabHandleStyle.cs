// Stand-in for DevComponents.DotNetBar.eGrabHandleStyle (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eGrabHandleStyle
    {
        None,
        Office2003
    }
}
