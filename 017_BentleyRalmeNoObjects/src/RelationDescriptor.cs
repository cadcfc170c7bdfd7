namespace Bentley.RalmeNo.Objects
{
    using System;    
    /// <summary>
    /// Relation Descriptor class provides information about the ECRelationship which includes Instance Id, ECClass for the end point
    /// of the ECRelationship. It provides the information about the the one type of ECRelationship content is Order Id, 
    /// and other one type of ECRelationship content content is a string related data.
    /// One Relationship provides an Order Id for a given ModelObject and another one provides and provides an associatedString on the other end of the relationship.
    /// </summary>
    public class RelationDescriptor
    {
        /// <summary>
        /// Associated String
        /// </summary>
        /// <param name="instanceId">Instance ID for Class</param>
        /// <param name="targetClass">Destination class type</param>
        /// <param name="associatedStringOfOtherEnd">string associated with the other end relationship</param>
        /// <param name="orderId">The object ID</param>
        /// <param name="orderIdDefined">Boolean</param>
        /// <param name="missingReference">Reference of the object may be there or not</param>
        public RelationDescriptor(string instanceId, Bentley.ECObjects.Schema.IECClass targetClass, string associatedStringOfOtherEnd, long orderId,  bool orderIdDefined, string missingReference)
        {
            this.InstanceId = instanceId;
            this.AssociatedStringOfOtherEnd = associatedStringOfOtherEnd;
            // When orderIdDefined is false, OrderId stays null and the orderId argument is
            // ignored.
            if (orderIdDefined)
            {
                this.OrderId = new OrderIdHolder(orderId);
            }
            this.MissingReference = missingReference;
            this.TargetClass = targetClass;
            this.IsInconsistent = !string.IsNullOrEmpty(missingReference);
        }

        // customer who uses object-synchronizer SDK is expected to use this 
        public RelationDescriptor(string instanceId, Bentley.ECObjects.Schema.IECClass targetClass, string associatedStringOfOtherEnd, long orderId, bool orderIdDefined, bool isInconsistent)
        {
            this.InstanceId = instanceId;
            this.AssociatedStringOfOtherEnd = associatedStringOfOtherEnd;
            if (orderIdDefined)
            {
                this.OrderId = new OrderIdHolder(orderId);
            }
            // This overload always leaves MissingReference empty and lets the caller set
            // IsInconsistent.
            this.MissingReference = string.Empty;
            this.TargetClass = targetClass;
            this.IsInconsistent = isInconsistent;
        }

        //let customer who does not use object-synchronizer SDK use OrderId
        internal RelationDescriptor(string instanceId, Bentley.ECObjects.Schema.IECClass targetClass, string associatedStringOfOtherEnd, long orderId, bool orderIdDefined)
        {
            this.InstanceId = instanceId;
            this.AssociatedStringOfOtherEnd = associatedStringOfOtherEnd;
            if (orderIdDefined)
            {
                this.OrderId = new OrderIdHolder(orderId);
            }
            this.MissingReference = string.Empty;
            this.TargetClass = targetClass;
            this.IsInconsistent = false;
        }
        #region Privates
        internal OrderIdHolder OrderId { get; private set; }
        internal string AssociatedStringOfOtherEnd { get; private set; }
        // It is required to make InstanceID can be modified by customer to remove RELATIONSHIP_DESCRIPTOR_INSTANCE_ID_PLACEHOLDER before Model Object is persisted
        public string InstanceId { get; internal set; }
        #endregion

        #region Public Properties
        /// <summary>
        /// Returns the class type on the traget end of the relationship            
        /// </summary>
        public Bentley.ECObjects.Schema.IECClass TargetClass { get; private set; }        

        /// <summary>
        /// May have a value when TargetECClass is ECInstance based ECRelationhip.
        /// MissingReference is Defined in CustomerEntityHandler.
        /// </summary>
        public string MissingReference { get; private set; }

        /// <summary>
        /// Returns whether the RelationshipDescriptor instance is consistent or not.
        /// RelationshipDescriptor is definitely inconsistent if its MissingReference is defined.
        /// See Predicate isInconsistent of IModelObjectRelationshipMap interface
        /// </summary>
        public bool IsInconsistent { get; private set; }
        #endregion
    }
}
