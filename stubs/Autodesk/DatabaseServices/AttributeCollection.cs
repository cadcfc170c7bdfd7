// Stand-in for Autodesk.AutoCAD.DatabaseServices.AttributeCollection: the attributes of a block reference, owned
// by it; enumerating gives their ids in order.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class AttributeCollection : IEnumerable<ObjectId>
    {
        private readonly BlockReference owner;

        internal AttributeCollection(BlockReference owner) { this.owner = owner; }

        public int Count => owner.Owned.OfType<AttributeReference>().Count();

        /// <summary>Adds the attribute to the reference; the reference must be in a drawing.</summary>
        public ObjectId AppendAttribute(AttributeReference attributeToAppend)
        {
            if (owner.Database == null) throw new Runtime.Exception(Runtime.ErrorStatus.NotInDatabase);
            return owner.Database.AddObject(attributeToAppend, owner, null);
        }

        public IEnumerator<ObjectId> GetEnumerator() =>
            owner.Owned.OfType<AttributeReference>().Select(a => a.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
