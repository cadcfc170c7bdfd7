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

        public enum MessageBoxType
        {
            OkCancel = -13,
            Ok = -97,
            LargeOk = -119,
            MediumAlert = -112,
            YesNoCancel = -113,
            YesNo = -121,
        }

        public enum MessageBoxIconType
        {
            NoSymbol = 0,
            Information = 1,
            Question = 2,
            Warning = 3,
            Critical = 4,
        }

        public enum MessageBoxValue
        {
            Apply = 1,
            Reset = 2,
            Ok = 3,
            Cancel = 4,
            Default = 5,
            Yes = 6,
            No = 7,
            Retry = 8,
            Stop = 9,
        }

        /// <summary>Prints the message and shows it as a message box (as the native manager does); hands back the button pressed.</summary>
        public static unsafe MessageBoxValue OpenMessageBox(MessageBoxType mbType, string message, MessageBoxIconType icon)
        {
            fixed (char* text = message ?? string.Empty)
                return (MessageBoxValue)Bentley.DgnPlatform.NotificationManager.OpenMessageBox((Bentley.DgnPlatform.NotificationManager.MessageBoxType)mbType, text, (Bentley.DgnPlatform.NotificationManager.MessageBoxIconType)icon);
        }
    }
}
