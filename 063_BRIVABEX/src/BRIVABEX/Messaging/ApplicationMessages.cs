/*
 * Declares a delegate type that takes a message string and returns a string.
 */
namespace BRIVABEX.Messaging
{
	#region Delegates

	internal delegate string ReceivedMessageDelegate(string message);

	#endregion
}
