/*
 * Contract for sending plain text messages and reporting exceptions.
 */
namespace PavementMarkingToolsCore
{
    public interface IMessageGenerator
    {
        void SendMessage(string message);
        void SendExceptionMessage(System.Exception ex);
    }
}
