// Stand-in for the host's message centre (Bentley.MstnPlatformNET.MessageCenter): messages are printed.
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public sealed class MessageCenter
    {
        public static MessageCenter Instance { get; } = new MessageCenter();

        private MessageCenter() { }

        public void ShowMessage(MessageType messageType, string brief, string detailed, MessageAlert alert)
        {
            HostRuntime.Print("[" + messageType + "] " + brief + (string.IsNullOrEmpty(detailed) ? string.Empty : " | " + detailed));
        }
    }
}
