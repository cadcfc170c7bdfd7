// Stand-in for Autodesk.AutoCAD.EditorInput.EntityJig: drags one entity, updated from the sampled input.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public abstract class EntityJig : Jig
    {
        protected EntityJig(Entity entity) { Entity = entity; }
        public Entity Entity { get; }
        protected abstract bool Update();
        protected internal override bool UpdateJig() => Update();
    }
}
