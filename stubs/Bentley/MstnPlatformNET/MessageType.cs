// Stand-in for the host's message-centre message kinds (Bentley.MstnPlatformNET.MessageType).
namespace Bentley.MstnPlatformNET
{
    public enum MessageType
    {
        Info,
        Warning,
        Error,
        Debug,
        /// <summary>An information message (the older name 204 uses), shown as Info.</summary>
        Information = Info,
        /// <summary>A progress message (212's SheetInfo library shows its progress so), shown as Info.</summary>
        ProgressInformation = Info,
        /// <summary>An overview message (194's progress of placing), shown as Info.</summary>
        Overview = Info,
        /// <summary>A progress-bar message (194), shown as Info.</summary>
        ProgressBar = Info,
    }
}
