/*
 * A listener added to and removed from ISessionManager that receives messages with their type,
 * text, detail and an integer of detail attributes.
 */
using System;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IMessageCenterListener
    {
        void MessageWrite( MessageType messageType, String message, String detail, int detailMessageAttributes );
    }
}
