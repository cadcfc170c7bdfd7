/*
 * Forwards user messages and exceptions to the IMessageGenerator given at construction, so output
 * can be redirected by passing a different implementation such as LogMessage.
 */
using System;


namespace PlaceBlockGroup
{
    public class MessageGenerator
    {
        private IMessageGenerator action;

        public MessageGenerator(IMessageGenerator concreteAction)
        {
            action = concreteAction;
        }

        public void SendMessageToUser(string message)
        {
            action.SendMessage(message);
        }

        public void SendExceptionToUser(Exception ex)
        {
            action.SendExceptionMessage(ex);
        }
    }
}
