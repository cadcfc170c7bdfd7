// Stand-in for the host's colour control callback (Bentley.MstnPlatformNET.WinForms.Controls.IColorControlUser): the
// control calls Finished(true) each time the user picks a colour.
namespace Bentley.MstnPlatformNET.WinForms.Controls
{
    public interface IColorControlUser
    {
        bool Finished(bool bUpdate);
    }
}
