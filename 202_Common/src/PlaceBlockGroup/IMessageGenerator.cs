using System;

namespace PlaceBlockGroup
{
    //if anything needs to send a message related to this event, it will need to inherit from this interface
    public interface IMessageGenerator
    {
        /// <summary>
        /// Sends plain text messages and exceptions separately.
        /// </summary>
        void SendMessage(string message);

        void SendExceptionMessage(Exception ex);
    }
}
