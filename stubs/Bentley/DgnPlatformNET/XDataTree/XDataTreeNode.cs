// Stand-in for the host's XData tree node (Bentley.DgnPlatformNET.XDataTree.XDataTreeNode); an element template is
// one: its path and the level its elements take.
namespace Bentley.DgnPlatformNET.XDataTree
{
    public class XDataTreeNode
    {
        internal XDataTreeNode(string path, string level)
        {
            Path = path;
            Level = level;
        }

        internal string Path { get; }
        internal string Level { get; }
    }
}
