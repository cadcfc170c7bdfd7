/*
 * IMessageGenerator that writes each message to Program.log, prefixed with the current short date
 * and time; exceptions are first expanded into their full inner-exception text.
 */
using Bentley.Interop;
using System;

namespace DalvoLor
{
    public class LogMessage : IMessageGenerator
    {
        public LogMessage()
        {}

        public void SendMessage(String message)
        {
            Program.log.WriteLine(DateTime.Now.ToShortDateString() + ", "
                + DateTime.Now.ToShortTimeString() + ": " + message);
        }

        public void SendExceptionMessage(Exception ex)
        {
            SendMessage(Program.log.BuildExceptionMessage(ex).ToString());
        }
    }
}
