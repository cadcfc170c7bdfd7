/*
 * Wraps an object so that references to the same object compare equal, with a Parent link that
 * only this assembly can set.
 */
namespace Bentley.RalmeNo.Objects.Presentation
{
    public class ObjectReference
    {
        public object Object
        {
            get;
            private set;
        }

        public ObjectReference Parent
        {
            get;
            internal set;
        }

        public ObjectReference(IObjectTracker os, ObjectKey key)
            : this(ObjectHandlerManager.Instance.GetObjectFromObjectKey(os, key))
        {

        }

        public ObjectReference(object obj)
        {
            Object = obj;
        }

        public override bool Equals(object obj)
        {
            ObjectReference rhs = obj as ObjectReference;
            if (rhs == null)
                return false;

            // Uses reference comparison, so wrappers of equal but distinct objects differ; Parent
            // is ignored.
            return rhs.Object == Object;
        }

        public override int GetHashCode()
        {
            return Object.GetHashCode();
        }

    }
}
