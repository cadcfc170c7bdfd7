// Stand-in for the host's message record (Bentley.DgnPlatformNET.NotifyMessageDetails), named by 046_uStnQCInspector:
// what NotificationManager.OutputMessage prints.
namespace Bentley.DgnPlatformNET
{
    public class NotifyMessageDetails
    {
        public NotifyMessageDetails(OutputMessagePriority priority, string briefMessage, string detailedMessage, NotifyTextAttributes textAttributes, OutputMessageAlert alert)
        {
            Priority = priority;
            BriefMessage = briefMessage;
            DetailedMessage = detailedMessage;
        }

        public OutputMessagePriority Priority { get; }

        public string BriefMessage { get; }

        public string DetailedMessage { get; }
    }
}
