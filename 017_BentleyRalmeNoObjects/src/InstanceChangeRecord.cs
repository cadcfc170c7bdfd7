using Bentley.EC.Persistence;
using System;
using System.Linq;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
	{
    /// <summary>
    /// This is part of the ECInstance InstanceChangeEventArguments: Each instance that changed gets an instance of this.
    /// It holds the information about the change, what type of change it is and what type it changed from persisted to in memory or back.
    /// </summary>
	public class InstanceChange
		{
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="instanceChangeType">Type of the instance change.</param>
		/// <param name="classOfInstance">The class of instance.</param>
		/// <param name="instanceIdBeforeChange">The instance id before change.</param>
		/// <param name="status">The status of the change for the system after processing.</param>
		public InstanceChange(ChangeSetElementState instanceChangeType, IECClass classOfInstance, String instanceIdBeforeChange, DependencyChangeStatus status = DependencyChangeStatus.None)
			{
			// This constructor leaves InstanceAfterChange and PreviousState null. It suits changes
			// where only the class and id are known.
			this.InstanceChangeType = instanceChangeType;
			this.ClassOfInstance = classOfInstance;
			this.InstanceIdBeforeChange = instanceIdBeforeChange;
			this.ChangeStatus = status;
			}

		/// <summary>
		///   Constructor.
		/// </summary>
		/// <param name="instanceChangeType">Type of the instance change.</param>
		/// <param name="instanceIdBeforeChange">The instance id before change.</param>
		/// <param name="instanceAfterChange">The instance instance after change.</param>
		/// <param name="status">The status of the change for the system after processing.</param>
		public InstanceChange(ChangeSetElementState instanceChangeType, String instanceIdBeforeChange, IECInstance instanceAfterChange, DependencyChangeStatus status = DependencyChangeStatus.None)
			{
			this.InstanceChangeType = instanceChangeType;
			// instanceAfterChange must not be null, because its class is read without a check.
			this.ClassOfInstance = instanceAfterChange.ClassDefinition;
			this.InstanceAfterChange = instanceAfterChange;
			this.InstanceIdBeforeChange = instanceIdBeforeChange;

			ObjectSnapShot t;
			// If no snapshot is attached to the instance, the TryGet return is ignored and
			// PreviousState is left as whatever the out parameter carries.
			PreviousStateAccessor.TryGetFrom(instanceAfterChange, out t);
			this.PreviousState = t;

			this.ChangeStatus = status;
			}

		/// <summary>
		/// Gets the class of the ECInstance
		/// </summary>
		public IECClass ClassOfInstance { get; private set; }

		/// <summary>
		/// Gets the ECInstance after the change.
		/// </summary>
		public IECInstance InstanceAfterChange { get; private set; }

		/// <summary>
		/// Gets the as a ECChangeSetElementState (What type of change did this set for the instance).
		/// </summary>
		public ChangeSetElementState InstanceChangeType { get; private set; }

		/// <summary>
		/// Gets the previous state of the object which includes the ec state to compare against
		/// </summary>
		public ObjectSnapShot PreviousState { get; private set; }

		/// <summary>
		/// Gets an ECId as a string before the change.		
		/// </summary>
		public String InstanceIdBeforeChange { get; private set; }

		/// <summary>
		/// Gets the resource ChangeSetElementState 
		/// </summary>
		public ChangeSetElementState ResourceChangeType { get; private set; }

		/// <summary>
		/// This says after the change set was processed what the system did with the ec instance.
		/// </summary>
		public DependencyChangeStatus ChangeStatus { get; private set; }

		/// <summary>
		/// A standard equals, hash that uses the instance state change as the key.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public override bool Equals(object obj)
			{
			InstanceChange other = obj as InstanceChange;
			if (other == null)
				return false;

			// Two records are equal when they share the pre-change id and change type. A New and a
			// Modified record for the same id are therefore different.
			return this.InstanceIdBeforeChange == other.InstanceIdBeforeChange &&
                   this.InstanceChangeType == other.InstanceChangeType;
			}

		/// <summary>
		/// A standard equals, hash that uses the instance state change as the key.
		/// </summary>
		/// <returns></returns>
		public override int GetHashCode()
			{
            // The hash uses the id alone, which stays consistent with Equals. A null
            // InstanceIdBeforeChange throws here, so records placed in hash sets need an id.
            return InstanceIdBeforeChange.GetHashCode();
			}
		}

    /// <summary>
    /// This is part of the ECInstance InstanceChangeEventArguments: Each Relationship instance that changed gets an instance of this.
    /// It holds the information about the change, what type of change it is and what type it changed from persisted to in memory or back.
    /// </summary>
    public class RelationshipChange
        {	
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="state">The state.</param>
		/// <param name="inst">The instance.</param>
		/// <param name="instanceId">The instance id.</param>
		/// <param name="sourceInstanceid">The source instance id.</param>
		/// <param name="sourceClass">The source class.</param>
		/// <param name="targetInstanceId">The target instance id.</param>
		/// <param name="targetClass">The target class.</param>
		internal RelationshipChange(ChangeSetElementState state, IECRelationshipInstance inst, String instanceId, String sourceInstanceid, IECClass sourceClass, String targetInstanceId, IECClass targetClass)
            {
			this.InstanceChangeType = state;
			// This is null if the instance's class is not a relationship class.
			this.ClassOfInstance = inst.ClassDefinition as IECRelationshipClass;
			this.InstanceIdBeforeChange = instanceId;

			this.SourceInstanceIdBeforeChange = sourceInstanceid;
			this.SourceClassBeforeChange = sourceClass;
			this.TargetInstanceIdBeforeChange = targetInstanceId;
			this.TargetClassBeforeChange = targetClass;
			String assocString;

			// when these were persisted they cause an insert of null if we don't have it. 
			if (ECHelpers.TryGetRelationshipTargetAssociatedString(inst, out assocString))
				this.TargetAssociatedString = assocString;
			if (ECHelpers.TryGetRelationshipSourceAssociatedString(inst, out assocString))
				this.SourceAssociatedString = assocString;
			// The order ids are left null when an end has no stored order id. GetOrderId then
			// returns null for that end.
			long orderId = 0;
			if (OrderedECRelationshipHelper.TryGetRelationshipOrderId(inst, OrderedECRelationshipHelper.OrderEnd.Source, out orderId))
				{
				this.SourceOrderId = new OrderIdHolder(orderId);
				}
			if (OrderedECRelationshipHelper.TryGetRelationshipOrderId(inst, OrderedECRelationshipHelper.OrderEnd.Target, out orderId))
				{
				this.TargetOrderId = new OrderIdHolder(orderId);
				}
			}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="state">The state.</param>
		/// <param name="cl">The cl.</param>
		/// <param name="instanceId">The instance id.</param>
		/// <param name="sourceInstanceid">The source instance id.</param>
		/// <param name="sourceClass">The source class.</param>
		/// <param name="targetInstanceId">The target instance id.</param>
		/// <param name="targetClass">The target class.</param>
		internal RelationshipChange(ChangeSetElementState state, IECRelationshipClass cl, String instanceId, String sourceInstanceid, IECClass sourceClass, String targetInstanceId, IECClass targetClass)
			{
			this.InstanceChangeType = state;
			this.ClassOfInstance = cl;
			this.InstanceIdBeforeChange = instanceId;

			this.SourceInstanceIdBeforeChange = sourceInstanceid;
			this.SourceClassBeforeChange = sourceClass;
			this.TargetInstanceIdBeforeChange = targetInstanceId;
			this.TargetClassBeforeChange = targetClass;
			}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="state">The state.</param>
		/// <param name="cl">The cl.</param>
		/// <param name="instanceId">The instance id.</param>
		/// <param name="sourceInstanceid">The source instance id.</param>
		/// <param name="sourceClass">The source class.</param>
		/// <param name="targetInstanceId">The target instance id.</param>
		/// <param name="targetClass">The target class.</param>
		/// <param name="status">The status.</param>
		/// <param name="sourceString">The source string.</param>
		/// <param name="targetString">The target string.</param>
		/// <param name="sourceOrderId">The source order id.</param>
		/// <param name="targetOrderId">The target order id.</param>
        public RelationshipChange(ChangeSetElementState state, IECRelationshipClass cl, String instanceId, String sourceInstanceid, IECClass sourceClass, String targetInstanceId, IECClass targetClass, 
			DependencyChangeStatus status, String sourceString, String targetString, OrderIdHolder sourceOrderId, OrderIdHolder targetOrderId)
            {
            this.InstanceChangeType = state;
            this.ClassOfInstance = cl;
            this.InstanceIdBeforeChange = instanceId;

            this.SourceInstanceIdBeforeChange = sourceInstanceid;
            this.SourceClassBeforeChange = sourceClass;
            this.TargetInstanceIdBeforeChange = targetInstanceId;
            this.TargetClassBeforeChange = targetClass;
			this.SourceAssociatedString = sourceString;
			this.TargetAssociatedString = targetString;
			this.ChangeStatus = status;
			this.SourceOrderId = sourceOrderId;
			this.TargetOrderId = targetOrderId;
            }

		/// <summary>
		/// Gets the as a ECChangeSetElementState (What type of change did this set for the instance).
		/// </summary>
		internal ChangeSetElementState InstanceChangeType { get; private set;}

		/// <summary>
		/// Gets the source associated string.
		/// </summary>
		internal String SourceAssociatedString { get; private set; }
		
		/// <summary>
		/// Gets the target associated string.
		/// </summary>
		internal String TargetAssociatedString { get; private set; }
		
		/// <summary>
		/// Gets the source instance id before the change.
		/// </summary>
		internal String SourceInstanceIdBeforeChange { get; private set; }
		
		/// <summary>
		/// Gets the target instance id before the change.
		/// </summary>
		internal String TargetInstanceIdBeforeChange { get; private set; }
		
		/// <summary>
		/// Gets the instance id before the change.
		/// </summary>
		internal String InstanceIdBeforeChange { get; private set; }
		
		/// <summary>
		/// Gets the class of the source instance before the change.
		/// </summary>
		internal IECClass SourceClassBeforeChange { get; private set; }
		
		/// <summary>
		/// Gets the class of the target instance before the change.
		/// </summary>
		internal IECClass TargetClassBeforeChange { get; private set; }
		
		/// <summary>
		/// Gets the class of instance.
		/// </summary>
		internal IECRelationshipClass ClassOfInstance { get; private set; }
			
		/// <summary>
		/// Gets the source order id. The holder is needed because even though its not IECValueContainer its mutable in that it can change to -1 when not found, 
		/// and to some value when found.
		/// </summary>
		internal OrderIdHolder SourceOrderId { get; private set; }

		/// <summary>
		/// Gets the target order id. The holder is needed because even though its not IECValueContainer its mutable in that it can change to -1 when not found, 
		/// and to some value when found.
		/// </summary>
		internal OrderIdHolder TargetOrderId { get; private set; }
					
		/// <summary>
		/// Gets the order id.
		/// </summary>
		/// <param name="orderEnd">The order end.</param>
		/// <returns></returns>
		internal OrderIdHolder GetOrderId(OrderedECRelationshipHelper.OrderEnd orderEnd)
			{
			// Any other enum value returns null.
			if (orderEnd == OrderedECRelationshipHelper.OrderEnd.Source) return this.SourceOrderId;
			if (orderEnd == OrderedECRelationshipHelper.OrderEnd.Target) return this.TargetOrderId;
			return null;
			}

		/// <summary>
		/// Gets the info.
		/// </summary>
		/// <param name="orderEnd">The order end.</param>
		/// <returns></returns>
		internal ModelRelationshipInfo GetInfo(OrderedECRelationshipHelper.OrderEnd orderEnd)
			{
			ModelRelationshipInfo outInfo = null;
			IECRelationshipClass relationshipClass = ModelLightweightClass.GetLightweightRelationshipClass(this.ClassOfInstance);
			// The target end maps to the Forward direction and every other end maps to Backward;
			// GetAssocString uses the same mapping.
			if (ECHelpers.HasTargetProperties(orderEnd == OrderedECRelationshipHelper.OrderEnd.Target ? new DirectedRelationship(relationshipClass, RelatedInstanceDirection.Forward) : new DirectedRelationship(relationshipClass, RelatedInstanceDirection.Backward)))
				{
				String assocString = GetAssocString(orderEnd);
				// A ModelRelationshipInfo is built only when the end has properties and its
				// associated string is known; otherwise null is returned.
				if (assocString != null)
					outInfo = new ModelRelationshipInfo(assocString, this.ClassOfInstance);
				}
			return outInfo;
			}

		/// <summary>
		/// Gets the assoc string.
		/// </summary>
		/// <param name="orderEnd">The order end.</param>
		/// <returns></returns>
		internal String GetAssocString(OrderedECRelationshipHelper.OrderEnd orderEnd)
			{
			String assocString = null;
			IECRelationshipClass relationshipClass = ModelLightweightClass.GetLightweightRelationshipClass(this.ClassOfInstance);
			DirectedRelationship directed = orderEnd == OrderedECRelationshipHelper.OrderEnd.Target ? new DirectedRelationship(relationshipClass, RelatedInstanceDirection.Forward) : new DirectedRelationship(relationshipClass, RelatedInstanceDirection.Backward);

			if (orderEnd == OrderedECRelationshipHelper.OrderEnd.Target)
				{
				// A string is returned for the target end when it has properties or is named. It
				// may still be null if none was captured at construction.
				if (ECHelpers.HasTargetProperties(directed) || ECHelpers.IsTargetNamed(directed))
					assocString = this.TargetAssociatedString;
				}

			if (orderEnd == OrderedECRelationshipHelper.OrderEnd.Source)
				{
				if (ECHelpers.HasSourceProperties(directed) || ECHelpers.IsSourceNamed(directed))
					assocString = this.SourceAssociatedString;
				}
			return assocString;
			}

		/// <summary>
		/// Gets the change status.
		/// </summary>
		internal DependencyChangeStatus ChangeStatus { get; private set; }

		/// <summary>
		/// Determines whether the specified object is equal to this instance.
		/// </summary>
		/// <param name="obj">The object to compare with this instance.</param>
		/// <returns></returns>
		public override bool Equals(object obj)
			{
			RelationshipChange other = obj as RelationshipChange;
			if (other == null)
				return false;

			// Equality follows the same rule as InstanceChange: the pre-change id plus the change
			// type. The endpoints are not compared.
			return this.InstanceIdBeforeChange == other.InstanceIdBeforeChange &&
                   this.InstanceChangeType == other.InstanceChangeType;
			}

		/// <summary>
		/// Returns a hash code for this instance.
		/// </summary>
		/// <returns></returns>
		public override int GetHashCode()
			{
            // A null InstanceIdBeforeChange throws here.
            return InstanceIdBeforeChange.GetHashCode();
			}

		/// <summary>
		/// Gets the instance id of the source or target endpoint.
		/// </summary>
		/// <param name="onSource">if set to <c>true</c> [on source].</param>
		/// <returns></returns>
		public String GetInstanceId(bool onSource)
			{
			// This returns the pre-change endpoint id, which may be null or empty.
			// GetRelationshipChangeList skips such ends.
			if (onSource)
				return this.SourceInstanceIdBeforeChange;
			return this.TargetInstanceIdBeforeChange;
			}
        }
	}
