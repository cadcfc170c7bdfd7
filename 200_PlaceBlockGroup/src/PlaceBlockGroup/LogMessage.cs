/*
 * Implements IMessageGenerator with message and exception handlers that return without doing
 * anything.
 */
using System;


namespace PlaceBlockGroup
{
    public class LogMessage : IMessageGenerator

    {
        public LogMessage() { }

        public void SendMessage(string message)
        {
        }

        public void SendExceptionMessage(Exception ex)
        {
        }
    }
}
