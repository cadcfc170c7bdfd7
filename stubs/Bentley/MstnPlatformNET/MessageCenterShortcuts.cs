// Stand-in for the host's message centre shortcuts (Bentley.MstnPlatformNET.MessageCenter.ShowInfoMessage,
// ShowErrorMessage): a message of that kind, with a dialog alert when asked; printed as ShowMessage prints.
namespace Bentley.MstnPlatformNET
{
    public static class MessageCenterShortcuts
    {
        extension(MessageCenter center)
        {
            public void ShowInfoMessage(string brief, string detailed, bool openAlert)
            {
                center.ShowMessage(MessageType.Info, brief, detailed, openAlert ? MessageAlert.Dialog : MessageAlert.None);
            }

            public void ShowErrorMessage(string brief, string detailed, bool openAlert)
            {
                center.ShowMessage(MessageType.Error, brief, detailed, openAlert ? MessageAlert.Dialog : MessageAlert.None);
            }
        }
    }
}
