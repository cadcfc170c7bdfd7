/*
 * Provides an IMessageGenerator for Common, but neither method acts on its argument.
 */
using System;
using Common;

namespace PavementMarkingTool
{
    public class LogMessage : IMessageGenerator
    {
        public LogMessage()
        {
        }

        public void SendMessage(string message)
        {
        }

        public void SendExceptionMessage(Exception ex)
        {
        }
    }
}
