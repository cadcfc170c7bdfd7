namespace PavementMarkingToolsCore
{
    /// <summary>
    /// Hands a message or an exception to the IMessageGenerator it is made with (Program.Log / LogEx).
    /// </summary>
    public class MessageGenerator
    {
        private readonly IMessageGenerator action;

        public MessageGenerator(IMessageGenerator concreteAction)
        {
            action = concreteAction;
        }

        public void SendMessageToUser(string message) => action.SendMessage(message);

        public void SendExceptionToUser(System.Exception ex) => action.SendExceptionMessage(ex);
    }
}
