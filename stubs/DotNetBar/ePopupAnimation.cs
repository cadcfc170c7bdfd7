// Stand-in for DevComponents.DotNetBar.ePopupAnimation (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum ePopupAnimation
    {
        ManagerControlled,
        None
    }
}
