/*
 * Messages and exceptions go through the IMessageGenerator passed to MessageGenerator's
 * constructor, so callers can report them without knowing how they are shown.
 */
using System;
using Common;

namespace Common
{
    public interface IMessageGenerator
    {
        void SendMessage(String message);
        void SendExceptionMessage(System.Exception ex);
    }

    public class MessageGenerator
    {
        private IMessageGenerator action;
        /// <summary>
        /// There is no null check, so a null action makes both Send methods throw.
        /// </summary>
        public MessageGenerator(IMessageGenerator concreteAction)
        {
            action = concreteAction;
        }
        public void SendMessageToUser(String message)
        {
            action.SendMessage(message);
        }
        public void SendExceptionToUser(System.Exception ex)
        {
            action.SendExceptionMessage( ex );
        }
    }
}
