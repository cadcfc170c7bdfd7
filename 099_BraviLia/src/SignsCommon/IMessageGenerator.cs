/*
 * Contract for sending plain text messages and reporting exceptions somewhere.
 */
using System;

namespace SignsCommon
{
    public interface IMessageGenerator
    {
        void SendMessage(string message);
        void SendExceptionMessage(Exception ex);
    }
}
