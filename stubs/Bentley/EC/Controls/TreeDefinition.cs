// Stand-in for the host's navigator tree definition (Bentley.EC.Controls.TreeDefinition), for 019's navigator roots:
// the tree control of one tree id over a repository connection; Refresh marks nothing but tells the listeners that
// the definition was refreshed, and ContentOutOfDate records that the shown content needs reloading.
using System.Windows.Forms;
using Bentley.ECSystem.Repository;

namespace Bentley.EC.Controls
{
    public delegate void OnTreeDefinitionRefreshHandler(TreeDefinition sender);

    public class TreeDefinition : Control
    {
        public TreeDefinition(string treeId, RepositoryConnection connection)
        {
            TreeId = treeId;
            Connection = connection;
        }

        public string TreeId { get; }

        public RepositoryConnection Connection { get; }

        public bool ContentOutOfDate { get; set; }

        public event OnTreeDefinitionRefreshHandler OnTreeDefinitionRefresh;

        public override void Refresh()
        {
            base.Refresh();
            OnTreeDefinitionRefresh?.Invoke(this);
        }
    }
}
