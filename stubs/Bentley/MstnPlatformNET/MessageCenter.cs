// Stand-in for the host's message centre (Bentley.MstnPlatformNET.MessageCenter): messages are printed.
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public sealed class MessageCenter
    {
        public static MessageCenter Instance { get; } = new MessageCenter();

        private MessageCenter() { }

        /// <summary>The status-bar message (printed when set).</summary>
        public string StatusMessage
        {
            get { return statusMessage; }
            set
            {
                statusMessage = value;
                HostRuntime.Print("[Status] " + value);
            }
        }

        private string statusMessage = string.Empty;

        /// <summary>
        /// The alert argument is ignored and the message is only printed; the host can raise a
        /// dialog for MessageAlert.Dialog.
        /// </summary>
        public void ShowMessage(MessageType messageType, string brief, string detailed, MessageAlert alert)
        {
            HostRuntime.Print("[" + messageType + "] " + brief + (string.IsNullOrEmpty(detailed) ? string.Empty : " | " + detailed));
        }
    }
}
