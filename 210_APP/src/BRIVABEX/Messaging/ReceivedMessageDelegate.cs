/*
 * Defines the signature for a handler that takes an incoming message string and returns a string.
 */
namespace BRIVABEX.Messaging
{
    using BRIVABEX.Diagnostics;
    using BRIVABEX.IO.Extensions;
    using BRIVABEX.Localisation;
    using BRIVABEX.Localisation.Extensions;

    internal delegate string ReceivedMessageDelegate(string message);
}
