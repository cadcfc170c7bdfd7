namespace Peltelin.Messaging
{
    /// <summary>
    /// The handler MessageWindow raises for each text message from the host; its reply is sent back (declared nowhere in
    /// this part; as the other parts' MessageWindow copies declare it).
    /// </summary>
    internal delegate string ReceivedMessageDelegate(string message);
}
