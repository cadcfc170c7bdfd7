// Stand-in for the host's UI event hook (Bentley.EC.Controls.IEventHookHandler), for 019's navigator roots: a handler
// told of the events of the applications it names; true (and a return code) when it handled one.
namespace Bentley.EC.Controls
{
    public interface IEventHookHandler
    {
        string[] ApplicationTypes { get; }

        bool EventCallback(string application, int hookCode, object args, ref int returnCode);
    }
}
