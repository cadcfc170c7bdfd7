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
    }
}
