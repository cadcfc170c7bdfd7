using Bentley.ECObjects.Instance;
namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Holds the RelationshipDescriptor and the ObjectKey of the other end.
    /// Doesn't hold the ECInstance.
    /// </summary>
    internal class RawRelationshipDescriptor
    {
        public RelationDescriptor RelationDescriptor { get; private set; }

        public RawRelationshipDescriptor(RelationDescriptor relationDescr)
        {
            this.RelationDescriptor = relationDescr;
            // With a null instance id the target gets a placeholder key that never resolves to an
            // object.
            if(null != this.RelationDescriptor.InstanceId)
            {
                this.TargetKey = new ObjectKeyInternal(this.RelationDescriptor.InstanceId, ObjectSpace.GetLightweightClass(this.RelationDescriptor.TargetClass));
            }
            else
            {
                // ":Unresolved" starts with ":", so this key is pooled and counts as persisting.
                this.TargetKey = new ObjectKeyInternal(":Unresolved");
            }
        }

        public ObjectKey TargetKey { get; private set; }

        //Note: We make an unresolved object if the InstanceId is null
        //      in this case the bucket stores a key to an non-persistable
        //      instance  "(:Unresolved)". An unresolved object might not
        //      be inconsistent !
        public bool IsInconsistent
        {
            get { return this.RelationDescriptor.IsInconsistent; }
        }

    }
}
