// Stand-in for the host's notifications (Bentley.DgnPlatformNET.NotificationManager): prompts are printed.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public static class NotificationManager
    {
        public static void OutputPrompt(string prompt)
        {
            HostRuntime.Print("[Prompt] " + prompt);
        }

        /// <summary>Prints the message (brief, then detailed) with its priority.</summary>
        public static void OutputMessage(NotifyMessageDetails message)
        {
            HostRuntime.Print("[" + message.Priority + "] " + message.BriefMessage + (string.IsNullOrEmpty(message.DetailedMessage) ? "" : " - " + message.DetailedMessage));
        }
    }
}
