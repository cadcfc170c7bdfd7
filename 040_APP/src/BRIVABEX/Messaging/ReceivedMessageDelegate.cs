/*
 * Callback signature that takes a received message string and returns a string.
 */
namespace BRIVABEX.Messaging {
	internal delegate string ReceivedMessageDelegate(string message);
}
