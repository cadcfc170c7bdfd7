// Stand-in for the host's tree refresh UI event (Bentley.EC.AbstractUI.TreeRefreshEvent), for 019's navigator roots: a
// request to reload the trees over a repository connection, sent to the event hooks registered for it.
using Bentley.EC.Controls;
using Bentley.ECSystem.Repository;

namespace Bentley.EC.AbstractUI
{
    public class TreeRefreshEvent
    {
        public const string APPLICATION = "TreeRefreshEvent";

        public TreeRefreshEvent(RepositoryConnection connection)
        {
            Connection = connection;
        }

        public RepositoryConnection Connection { get; }

        /// <summary>Sends the event (hook code 1 for a full reload, 0 otherwise); true when a hook handled it.</summary>
        public bool Trigger(bool fullReload)
        {
            int returnCode;
            return EventHookManager.SendEvent(APPLICATION, fullReload ? 1 : 0, this, out returnCode);
        }
    }
}
