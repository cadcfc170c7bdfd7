namespace PavementMarkingToolsCore
{
    /// <summary>
    /// The IMessageGenerator that writes to the tool's log file.
    /// </summary>
    public class LogMessage : IMessageGenerator
    {
        public void SendMessage(string message) => Common.LogUtility.Log(message);

        public void SendExceptionMessage(System.Exception ex) => Common.LogUtility.LogEx(ex);
    }
}
