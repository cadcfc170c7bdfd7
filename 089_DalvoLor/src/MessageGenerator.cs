/*
 * Forwards user messages and exceptions to the IMessageGenerator given at construction.
 * Program.Log and Program.LogEx wrap a new LogMessage in one of these for each call.
 */
using System;
using System.Windows.Forms;

namespace DalvoLor
{
    public class MessageGenerator
    {
        private IMessageGenerator action = null;
        public MessageGenerator(IMessageGenerator concreteAction)
        {
            this.action = concreteAction;
        }
        public void SendMessageToUser(string message)
        {
            this.action.SendMessage(message);
        }
        public void SendExceptionToUser(Exception ex)
        {
            this.action.SendExceptionMessage(ex);
        }

        
    }
}
