/*
 * Tree node for an object listed under a class node, using BaseObjectNode's behavior unchanged,
 * with no undefined state.
 */
using static Bentley.RalmeNo.Objects.ECHelpers;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Color = System.Drawing.Color;

namespace Bentley.RalmeNo.Objects.Presentation.GenericTree
{
    internal class ObjectNode : BaseObjectNode
    {
        public ObjectNode(IObjectSpace objectSpace, ObjectKey objkey, RootNode rootNode)
            : base(rootNode, objkey, objectSpace)
        {
        }
    }
}
