namespace PlaceBlockGroup
{
    using System;

    /// <summary>Message generator for the commands within the library.</summary>
    public class MessageGenerator
    {
        private IMessageGenerator action;

        /// <summary>Initializes a new instance of the <see cref="MessageGenerator" /> class.</summary>
        /// <param name="concreteAction">The type of message generator.</param>
        public MessageGenerator(IMessageGenerator concreteAction)
        {
            this.action = concreteAction;
        }

        /// <summary>
        /// Sends the message to user.
        /// </summary>
        /// <param name="message">The message.</param>
        public void SendMessageToUser(string message)
        {
            // No null check is made on the injected generator, so a null passed to the constructor
            // only fails here when a message is sent.
            this.action.SendMessage(message);
        }

        /// <summary>
        /// Sends the exception to user.
        /// </summary>
        /// <param name="ex">The exception.</param>
        public void SendExceptionToUser(Exception ex)
        {
            this.action.SendExceptionMessage(ex);
        }
    }
}
