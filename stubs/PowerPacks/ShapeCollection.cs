// Stand-in for Microsoft.VisualBasic.PowerPacks.ShapeCollection: a container's shapes.
using System.Collections.ObjectModel;

namespace Microsoft.VisualBasic.PowerPacks
{
    public sealed class ShapeCollection : Collection<Shape>
    {
        private readonly ShapeContainer owner;

        internal ShapeCollection(ShapeContainer owner) { this.owner = owner; }

        public void AddRange(Shape[] shapes)
        {
            foreach (var shape in shapes) Add(shape);
        }

        protected override void InsertItem(int index, Shape item)
        {
            item.Parent = owner;
            base.InsertItem(index, item);
            owner.Invalidate();
        }
    }
}
