// Stand-in for the host's notifications (Bentley.MstnPlatformNET.NotificationManager): prompts are printed.
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public static class NotificationManager
    {
        public static void OutputPrompt(string prompt)
        {
            HostRuntime.Print("[Prompt] " + prompt);
        }
    }
}
