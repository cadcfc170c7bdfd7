/*
 * Keeps a navigator subtree in step with object-space changes for objects of type T. A node
 * registers itself and its root with the shared TrackableObjectSpaceEventHub through
 * TrackObjectSpace, which SetParent calls. The hub then calls OnObjectsChanged, which widens the
 * reported changes with their cached ancestors and passes each one to ParseChanges. ParseChanges
 * matches the change type against T and compares freshly produced children with the relationship
 * instances already cached on each node. It then asks the hub to schedule node deletions,
 * detachments and additions instead of editing the tree directly. Caches of child lists and of
 * modified non-T objects are shared by all changes within one notification.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.EC.Persistence;
using System.Reflection;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    ///     <para>
    ///         Allow RootNode to start listening to TrackableObjectSpaceEventHub for any changes on ECObject
    ///         under its ObjectSpace.   If there any changes that related to the objectType we are interested in.
    ///         TrackableObjectSpaceEventHub will call back to the node to update the tree on any changed nodes.
    ///     </para>
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public abstract partial class TrackableModelTreeNode<T> : NavObject, TrackableObjectSpaceEventHub.IOnObjectsChanged
        where T : class
    {
        /// <summary>
        /// Node passed to TrackObjectSpace. Its filled state gates ParseChanges, and its object
        /// space is used to unregister on dispose. Null before tracking starts, after disposal, and
        /// after a notification finds this node stale.
        /// </summary>
        private NavObject m_rootNode;
        #region Properties

        /// <summary>
        /// Hub singleton taken at registration; null until TrackObjectSpace runs, which is why
        /// removal uses null-conditional calls.
        /// </summary>
        private TrackableObjectSpaceEventHub HubInstance { get; set; }
        #endregion

        #region Constructors

        protected TrackableModelTreeNode()
        {
        }

        public TrackableModelTreeNode(NavObject parent, object obj)
            : base(parent, obj)
        {
        }

        public TrackableModelTreeNode
            (
            NavObject parent,
            IObjectSpace objSpace,
            string modelName,
            object obj,
            string treeProviderName
            )
            : base(parent, objSpace, modelName, obj, treeProviderName)
        {
        }
        #endregion

        #region Tracking Object Space

        /// <summary>
        /// Registers this node with the hub under node's object space, keeping node as the root
        /// whose filled state governs later updates.
        /// </summary>
        public void TrackObjectSpace(NavObject node)
        {
            HubInstance = TrackableObjectSpaceEventHub.GetInstance();
            HubInstance.AddTrackedObjectSpaceAndNode(node.ObjectSpace, this, node);
            m_rootNode = node;
        }

        public override void SetParent(NavObject parent)
        {
            // Registration runs before the base call and uses the new parent's object space, so
            // the parent becomes the tracked root.
            TrackObjectSpace(parent);
            base.SetParent(parent);
        }

        protected override void Dispose(bool disposing)
        {
            // Unregisters only when tracking began and the root still has an object space.
            // m_rootNode is cleared either way, so a later dispose skips this block.
            if (m_rootNode != null)
            {
                if (m_rootNode.ObjectSpace != null)
                {
                    HubInstance?.RemoveNodeReference(m_rootNode.ObjectSpace, this);
                }
                m_rootNode = null;
            }

            base.Dispose(disposing);
        }
        #endregion

        #region Hub

        /// <summary>
        /// All pooled copies of the object with this key in this tree provider and object space;
        /// ParseChanges handles each one in turn.
        /// </summary>
        public IEnumerable<NavObject> GetNodes(ObjectKey objKey)
        {
            var objSpace = ObjectSpace;
            return NavigatorNodePool.Instance.GetNavObjects(TreeProviderName, objSpace, objKey);
        }

        /// <summary>
        ///     <para>
        ///         When DeleteReference is detected, thre won't be objKey currently.  If we use the default comparition method, DeleteReference will never be
        ///     treated as a dirty node.  To resolve the issue, I used an dynamic class to represent DeleteReference and also interpret it is a tracked node. It is
        ///     really hack, due to the fact that DeleteReference doesn't give us enough information.
        ///         However, in reality, if one node DeleteReference, means its own state changed (aka modified). So it should be all right to treat it as DeleteReference
        ///         as its own node.
        ///     </para>
        /// </summary>
        internal class _DummyDgnReference { }

        public bool IsReferenceNode(ObjectKey objKey)
        {
            // True only for the key-less marker change built for reference attach operations, and
            // only on nodes whose T is the marker type or whose IsObjectTypeEquivalent override
            // accepts it.
            return (objKey == null &&
                (typeof(T).Equals(typeof(_DummyDgnReference)) ||
                IsObjectTypeEquivalent(typeof(_DummyDgnReference))));
        }

        #region OnObjectsChange

        /// <summary>
        /// Finds the node under which obj should now appear: the parent of the first child, in
        /// depth-first order from this node, whose ObjectReference equals obj. Returns null when
        /// the object space is disposed, obj is not of interest, or no child shows obj.
        /// </summary>
        private NavObject GetWantToBeParent(object obj, Func<NavObject, IList<NavObject>> collectedChildren)
        {
            NavObject retVal = null;
            if (ObjectSpace.IsDisposed)
            {
                return null;
            }
            if (IsInsterestedInObject(obj))
            {
                var parseNode = this as NavObject;
                // Visited set keyed by instance id, so each branch is searched once per lookup.
                var collectedNodes = new Dictionary<string, object>();
                retVal = GetWantToBeParent(parseNode, obj, parseNode, collectedNodes, collectedChildren);
            }

            return retVal;
        }

        /// <summary>
        /// existingParent is the node one level above startParent. A match found deeper than this
        /// node's direct children therefore also schedules an addition with existingParent and
        /// startParent before startParent is returned.
        /// </summary>
        private NavObject GetWantToBeParent(NavObject startParent, object obj, NavObject existingParent, Dictionary<string, object> collectedNodes, Func<NavObject, IList<NavObject>> collectedChildren)
        {
            // Children come from the per-event cache callback, so repeated lookups do not call
            // GetAllChildren again.
            foreach (var childNode in collectedChildren(startParent))
            {
                // A child of the same CLR type that is not obj is skipped without descending into
                // it.
                if (childNode.ObjectReference != null && childNode.ObjectReference.GetType().Equals(obj.GetType()))
                {
                    if (childNode.ObjectReference.Equals(obj))
                    {
                        // At the top level both arguments are this node, so the ids match and no
                        // addition is scheduled.
                        if (existingParent.ECInstance != null && startParent.ECInstance != null &&
                            existingParent.ECInstance.InstanceId.Equals(startParent.ECInstance.InstanceId))
                        {
                            return startParent;
                        }
                        else
                        {
                            HubInstance.ScheduleNodeAddition(existingParent, startParent);
                            return startParent;
                        }
                    }
                    continue;
                }
                var childNodeKey = childNode.ECInstance.InstanceId;
                if (!collectedNodes.ContainsKey(childNodeKey))
                {
                    collectedNodes.Add(childNodeKey, childNode);
                    // The current parent becomes existingParent for the next level down.
                    NavObject tryPrarent = GetWantToBeParent(childNode, obj, startParent, collectedNodes, collectedChildren);
                    if (tryPrarent != null)
                    {
                        return tryPrarent;
                    }
                }
            }
            return null;
        }

        public virtual bool IsInsterestedInObject(Object obj)
        {
            // Default matches by runtime type; overrides change which objects GetWantToBeParent
            // will place.
            return obj is T;
        }

        public void OnObjectsChanged(IObjectSpace objSpace, ObjectsChangedEventArgs e)
        {
            // A node that has left the pool, or whose object space is disposed, unregisters itself
            // on the first notification instead of processing it.
            if (InPool == false || (ObjectSpace != null && ObjectSpace.IsDisposed))
            {
                HubInstance?.RemoveNodeReference(objSpace, this);
                m_rootNode = null;
                return;
            }
            
            // Changes from any other object space, or with no object space on either side, are
            // ignored.
            if (objSpace == null || ObjectSpace == null || ObjectSpace.Equals(objSpace) == false)
            {
                return;
            }

            // Shared by every change in this notification: it collects modified objects whose type
            // does not match T, and HaveModifiedChildren consults it.
            var parsedChanges = new HashSet<object> ();
            // Children lists keyed by instance id, filled lazily by the callback below.
            // GetAllChildren therefore runs at most once per node per notification, even when many
            // changes touch the same branch.
            var collectedChildren = new Dictionary<string, IList<NavObject>>();

            var upstreamChanges = GetUpperLevelChangedNodes(objSpace, e);

            foreach (var change in upstreamChanges)
            {
                // Unchanged entries are skipped; they are not passed to ParseChanges.
                if (change.Action == ChangeSetElementState.Unchanged)
                    continue;

                ParseChanges(change.ObjectType, change.ObjectKey, change.Action, change.CLRObject, parsedChanges,
                    (NavObject startParent) =>
                    {
                        var key = startParent.ECInstance.InstanceId;
                        if (!collectedChildren.ContainsKey(key))
                        {
                            collectedChildren.Add(key, startParent.GetAllChildren(ChildrenType.Explorer));
                        }
                        return collectedChildren[key];
                    }
                );

            }
        }

        /// <summary>
        ///     <para>
        ///         When user set localize change and then commit, the DB update trigger still sending out data one by
        ///     one, even the same relationship got change more than 50 times. I construct an dictrum to collecting all
        ///     relations and all data updates of actual data. This goes on for traversing.
        ///         The detail implementation is in the UpstreamGrabberList class.
        ///     </para>
        /// </summary>
        private IEnumerable<ChangeInfo> GetUpperLevelChangedNodes(IObjectSpace objectSpace, ObjectsChangedEventArgs e)
        {
            // AddChange appends each change before its ancestors, so ParseChanges sees a changed
            // object before the cached nodes above it.
            var retVal = new UpstreamGrabberList();
            foreach (var change in e.Changes)
            {
                // A reference change with an attach operation other than None has no object key.
                // It is reported as a Modified marker change with a null key, which
                // IsReferenceNode recognizes later.
                if (change.ReferenceChanged && change.AttachOperation != ReferenceAttachOperation.None)
                {
                    retVal.Add(new ChangeInfo(typeof(_DummyDgnReference), null, ChangeSetElementState.Modified, new _DummyDgnReference()));
                }
                else
                {
                    // Besides the change itself, AddChange appends Modified entries for the cached
                    // ancestors of a modified or deleted object.
                    retVal.AddChange(new ChangeInfo(change.ObjectType, change.ObjectKey, change.Action, change.CLRObject), objectSpace, this);

                    if (change.RelationshipChangeInfo != null)
                    {
                        // The relationship target is added unless the relationship was deleted
                        // while its target still exists. For a deleted relationship, the CLR
                        // object is passed as null.
                        if (change.RelationshipChangeInfo.Action != ChangeSetElementState.Deleted ||
                            change.RelationshipChangeInfo.TargetIsDeleted)
                        {
                            retVal.AddChange(new ChangeInfo(change.RelationshipChangeInfo.TargetType,
                                change.RelationshipChangeInfo.TargetKey, change.RelationshipChangeInfo.Action,
                                (change.RelationshipChangeInfo.Action == ChangeSetElementState.Deleted) ?
                                null : change.RelationshipChangeInfo.TargetCLRObject), objectSpace, this);
                        }
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        ///     <para>
        ///         This compare all the changes one to one using expensive approach.
        ///     </para>
        /// </summary>
        /// <param name="changes"></param>
        private void _debug_CheckAllChanges(IEnumerable<ChangeInfo> changes)
        {
            var oldChanges = new Dictionary<string, ChangeInfo>();

            foreach (var change in changes)
            {
                var match = false;

                var objectTypeChanged = change.ObjectType;
                if (objectTypeChanged == typeof(T))
                {
                    match = true;
                }
                else
                {
                    while (objectTypeChanged.BaseType != null)
                    {
                        if (objectTypeChanged == typeof(T))
                        {
                            match = true;
                            break;
                        }
                        objectTypeChanged = objectTypeChanged.BaseType;
                    }
                }

                if (match)
                {
                    if (this.m_rootNode.AreChildrenFilled == false)
                    {
                        return;
                    }

                    string objectName = string.Empty;
                    if (change.CLRObject != null)
                    {

                        PropertyInfo nameProp = change.ObjectType.GetProperty("Name");
                        if (nameProp != null)
                            objectName = (string)nameProp.GetValue(change.CLRObject);
                    }
                    if (string.IsNullOrEmpty(objectName))
                        objectName = "????";

                    // The key joins action, type, name and object key, so identical repeated
                    // notifications collapse into one entry.
                    var checKey = change.Action.ToString() + ":::" + change.ObjectType.ToString() + ":::" + objectName + ":::" + change.ObjectKey;
                    if (!oldChanges.ContainsKey(checKey) && change.Action != ChangeSetElementState.Unchanged)
                    {
                        oldChanges.Add(checKey, change);
                    }
                }
            }
            var name = GetName();
        }

        /// <param name="collectedChildren">
        ///     Cache Key and collected children node using GetChildren method.  Children is a database driven method (heavy
        ///     size synchronized call) However, if one children has many  nodes, each HaveModifiedChildren recursive called GetChildren
        ///     much more than is needed.  This is the main reason once the folder is expanded, it become very slow on refreshing and processing
        ///     notifications.
        ///     </param>
        private void ParseChanges(Type objectTypeChanged, ObjectKey objKeyChanged, ChangeSetElementState changeState, object changedCLRObject, 
            HashSet<object> interogatedObjects, Func<NavObject, IList<NavObject>> collectedChildren)
        {
            var matchedType = false;

            var tempType = objectTypeChanged;
            // A type matches when it is T, when an IsObjectTypeEquivalent override accepts it, or
            // when T appears in its base-class chain. An interface T can only be reached through
            // IsObjectTypeEquivalent, because BaseType never yields interfaces.
            if (tempType == typeof(T) || IsObjectTypeEquivalent(tempType))
            {
                matchedType = true;
            }
            else
            {
                while (tempType.BaseType != null)
                {
                    if (tempType == typeof(T))
                    {
                        matchedType = true;
                        break;
                    }
                    tempType = tempType.BaseType;
                }
            }

            // A modified object of another type is recorded so that nodes showing it are refreshed
            // when HaveModifiedChildren checks a matching ancestor. Because AddChange lists a
            // change before its ancestors, the record exists before those ancestors are processed.
            if (matchedType == false && changeState == ChangeSetElementState.Modified)
            {
                if (interogatedObjects.Contains(changedCLRObject) == false)
                {
                    interogatedObjects.Add(changedCLRObject);
                }
            }

            //Use exact typeof(T) but not generic.  For instance, IDgnModelRefView, typeof(T) doesn't work as interface T is not generic to T.
            if (matchedType)
            {
                if (false == IsObjectValidForTracking(changedCLRObject, changeState))
                {
                    //Just means there is nothing the state that we are want to.  This is a business context check
                    //instead of a technical check like node count and fill states.  This means we shall go ahead 
                    //to check the tech status is fine without doing all the expensive checking.
                    return;
                }

                // Nothing is updated until the root's children have been filled.
                NavObject node = m_rootNode;
                if (node.AreChildrenFilled == false)
                {
                    return;
                }
                //There is a forgoting update when create a new reference, try to fix it. 
                if (IsReferenceNode(objKeyChanged))
                {
                    // For the reference marker, every cached child of this node is force-removed
                    // from its parent and its cached descendants are detached. Each instance is
                    // handled once. Then a forced addition with a null object is scheduled on this
                    // node itself.
                    var deletedInstances = UpstreamGrabberList.
                        GetNotLoadrelatedInstances(ECInstance, 
                        ((IECNamedValueContainer)ECInstance).ClassDefinition);
                    var notifiedDeleteNodes = new Dictionary<string, object>();
                    foreach (var deleteChild in deletedInstances)
                    {
                        var newChildInstance = deleteChild as LightweightInstance;
                        if (newChildInstance != null)
                        {
                            if (notifiedDeleteNodes.ContainsKey(newChildInstance.InstanceId) == false)
                            {
                                var navNode = newChildInstance.InstanceData as NavObject;
                                notifiedDeleteNodes.Add(newChildInstance.InstanceId, navNode);
                                if (navNode != null)
                                {
                                    HubInstance.ScheduleNodeDeletion(navNode.Parent, navNode, true /*forceRemove*/);
                                    DeleteCachedDownstreamChildren(navNode, this.ObjectSpace, notifiedDeleteNodes);
                                }
                            }
                        }
                    }
                    HubInstance.ScheduleNodeAddition(this, null, true /*forceMove*/);
                }
                else
                {
                    // Each pooled copy of the changed object is handled separately; node now
                    // refers to that copy's parent.
                    foreach (var myClonedNode in GetNodes(objKeyChanged))
                    {
                        node = myClonedNode.Parent;
                        if (node == null) //No parent node, update the underline node is fine.
                        {
                            if (changeState == ChangeSetElementState.Modified)
                            {
                                myClonedNode.OnPropertyChange(ChangeSetElementState.Modified);
                            }
                            continue;
                        }

                        if (changeState == ChangeSetElementState.Modified ||
                            changeState == ChangeSetElementState.Deleted)
                        {
                            if (changeState == ChangeSetElementState.Modified)
                            {
                                // When the copy's branch still matches its cached children, only
                                // the copy is refreshed and the whole method returns at once.
                                if (false == IsModifiedInTree(node, myClonedNode, interogatedObjects, collectedChildren))
                                {
                                    myClonedNode.OnPropertyChange(ChangeSetElementState.Modified);
                                    return;
                                }
                            }
                            // Position for re-adding the copy: a MovedIndex of 2 gives 3.
                            int movedIndex = myClonedNode.MovedIndex + 1;
                            // The copy is scheduled for deletion only if one of its ancestors has
                            // this node's instance id, so copies in other branches are left in
                            // place.
                            for (NavObject nodeFoundStillOwnByParent = node;
                                nodeFoundStillOwnByParent != null;
                                nodeFoundStillOwnByParent = nodeFoundStillOwnByParent.Parent)
                            {
                                if (nodeFoundStillOwnByParent.ECInstance != null &&
                                    ECInstance != null &&
                                    nodeFoundStillOwnByParent.ECInstance.InstanceId == ECInstance.InstanceId)
                                {
                                    HubInstance.ScheduleNodeDeletion(node, myClonedNode);
                                    var deletedChildren = new Dictionary<string, object>();
                                    DeleteCachedDownstreamChildren(myClonedNode, this.ObjectSpace, deletedChildren);
                                    break;
                                }
                            }
                            if (changeState == ChangeSetElementState.Modified)
                            {
                                // A modified object is re-added wherever GetWantToBeParent now
                                // finds it, at the saved index, unless its parent node references
                                // the same instance id as the copy.
                                if (myClonedNode.Parent == null || 
                                    (false == myClonedNode.Parent.ObjectReferenceInstanceId.Equals(myClonedNode.ObjectReferenceInstanceId)))
                                {
                                    node = GetWantToBeParent(changedCLRObject, collectedChildren);
                                    if (node != null)
                                    {
                                        HubInstance.ScheduleNodeAddition(node, changedCLRObject, movedIndex);
                                    }
                                }
                            }
                        }
                    }
                }
                // New objects are placed under the parent whose fresh children now list them.
                if (changeState == ChangeSetElementState.New)
                {
                    node = GetWantToBeParent(changedCLRObject, collectedChildren);
                    if (node != null)
                    {
                        HubInstance.ScheduleNodeAddition(node, changedCLRObject);
                    }
                }
            }
        }

        /// <summary>
        /// Recursively schedules detachment of every cached descendant reachable through
        /// initialized relationships, each instance once. Instances without a NavObject are
        /// recorded but not descended into.
        /// </summary>
        private void DeleteCachedDownstreamChildren(NavObject parentNode, IObjectSpace objectSpace, Dictionary<string, object> parsedNodes)
        {
            var deletedInstances = UpstreamGrabberList.GetNotLoadrelatedInstances(parentNode.ECInstance, 
            ((IECNamedValueContainer)parentNode.ECInstance).ClassDefinition);
            foreach (var changedChildInstance in deletedInstances)
            {
                var newChildInstance = changedChildInstance as LightweightInstance;
                if (newChildInstance != null)
                {
                    if (parsedNodes.ContainsKey(newChildInstance.InstanceId) == false)
                    {
                        var currentNode = newChildInstance.InstanceData as NavObject;
                        parsedNodes.Add(newChildInstance.InstanceId, currentNode);
                        if (currentNode != null)
                        {
                            HubInstance.ScheduleNodeDetachment(parentNode, currentNode);
                            DeleteCachedDownstreamChildren(currentNode, objectSpace, parsedNodes);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns false, leaving the copy in place, when the parent's children are not filled or
        /// when the matching fresh child has the same cached children. Returns true when no fresh
        /// child of the parent shows the same object with the same type name, and the caller then
        /// treats the copy as moved.
        /// </summary>
        private bool IsModifiedInTree
            (
            NavObject parentNode, 
            NavObject childNode, 
            HashSet<object> interogatedObjects,
            Func<NavObject, IList<NavObject>> collectedChildren
            )
        {
            bool retVal = true;

            if (parentNode.AreChildrenFilled == false)
            {
                return false;
            }

            foreach (var clonedChildNode in collectedChildren(parentNode))
            {
                if (clonedChildNode.ObjectReference != null &&
                    clonedChildNode.ObjectReference.Equals(childNode.ObjectReference) &&
                    clonedChildNode.UniqueTypeName == childNode.UniqueTypeName)
                {
                    // A new cycle guard is created for each comparison.
                    Dictionary<string, bool> stackOverflowProtect = new Dictionary<string, bool>();

                    retVal = HaveModifiedChildren(clonedChildNode, childNode, ref stackOverflowProtect, interogatedObjects, collectedChildren);
                    break;
                }
            }
            return retVal;
        }

        /// <summary>
        ///     <para>
        ///         Sometimes the parent children structures are not following the rule that we design. Aka, certain objects of current
        ///     parent can be created during certain execution code.  We use this feature only if we find the case that we can update these
        ///     instances on the fly.
        ///     </para>
        /// </summary>
        protected virtual bool ContainsUntrackableNonCifObjects()
        {
            // With the default false, UpdateTrackableCifObjectNode reports a count mismatch as a
            // change without editing any children.
            return false;
        }

        /// <summary>
        /// For nodes that replace their children on change, removes every instance related to
        /// childNode through currentChild's class and schedules currentChild's fresh children under
        /// childNode. Returns true once scheduled, and false when either side is unfilled or
        /// replacement is off.
        /// </summary>
        private bool UpdateDynamicChildrenRootNode(NavObject currentChild, NavObject childNode)
        {
            if (childNode.AreChildrenFilled == false || currentChild.AreChildrenFilled == false)
            {
                return false;
            }
            var replaceChildOnChange = currentChild.ReplaceChildrenOnChange;
            if (replaceChildOnChange == false)
            {
                return false;
            }
            var childNodes = currentChild.GetAllChildren(ChildrenType.Explorer);
            var relatedInstances = UpstreamGrabberList.GetRelatedInstances(childNode.ECInstance, 
                ((IECNamedValueContainer)(currentChild.ECInstance)).ClassDefinition);
            var allRelatedChildrenInstances = new List<IECInstance>(relatedInstances);

            var deletedChildren = new Dictionary<string, object>();
            foreach (var changedChildInstance in allRelatedChildrenInstances)
            {
                var newChildInstance = changedChildInstance as LightweightInstance;
                if (newChildInstance != null)
                {
                    var deleteChild = newChildInstance.InstanceData as NavObject;
                    HubInstance.ScheduleNodeDeletion(childNode, deleteChild);
                    DeleteCachedDownstreamChildren(deleteChild, this.ObjectSpace, deletedChildren);
                }
            }
            HubInstance.ScheduleNodesAddition(childNode, childNodes);
            return true;
        }

        /// <summary>
        /// Diffs fresh children against cached instances by instance id. For fresh {a,b,c} and
        /// cached {b,c,d}: d is scheduled for deletion with its descendants detached, a is
        /// scheduled for addition, and b and c stay. Duplicate ids among the fresh children make
        /// Dictionary.Add throw.
        /// </summary>
        private bool UpdateTrackableCifObjectNode(NavObject childNode, IEnumerable<IECInstance> cachedChildren, IList<NavObject> children)
        {
            if (false == ContainsUntrackableNonCifObjects())
            {
                return true;
            }

            var deletedChildren = new Dictionary<string, object>();
            var newChildren = new Dictionary<string, NavObject>();
            foreach (var newChild in children)
            {
                newChildren.Add(newChild.ECInstance.InstanceId, newChild);
            }
            foreach (var changedChildInstance in cachedChildren)
            {
                var newChildInstance = changedChildInstance as LightweightInstance;
                if (newChildInstance != null)
                {
                    if (deletedChildren.ContainsKey(newChildInstance.InstanceId) == false)
                    {
                        var deleteChild = newChildInstance.InstanceData as NavObject;
                        deletedChildren.Add(newChildInstance.InstanceId, deleteChild);
                        if (newChildren.ContainsKey(newChildInstance.InstanceId))
                        {
                            // Present on both sides, so it is nulled to keep it from being
                            // re-added.
                            newChildren[newChildInstance.InstanceId] = null;
                        }
                        else if (deleteChild != null)
                        {
                            HubInstance.ScheduleNodeDeletion(childNode, deleteChild);
                            DeleteCachedDownstreamChildren(deleteChild, this.ObjectSpace, deletedChildren);
                        }
                    }
                }
            }
            foreach (var newChild in newChildren.Values)
            {
                if (newChild != null)
                {
                    HubInstance.ScheduleNodeAddition(childNode, newChild);
                }
            }
            return true;
        }

        /// <summary>
        /// Compares the fresh children of currentChild with the relationship instances cached on
        /// childNode; returns true when they differ.
        /// </summary>
        private bool HaveModifiedChildren(NavObject currentChild, NavObject childNode,
            ref Dictionary<string,bool> stackOverflowProtect, HashSet<object> interogatedObjects, 
            Func<NavObject, IList<NavObject>> collectedChildren)
        {
            // The guard key pairs both instance ids, for example "12*34". A pair seen before
            // returns false, so cyclic relationships end the recursion.
            String stackKey = currentChild.ECInstance.InstanceId + "*" + childNode.ECInstance.InstanceId;
            if (stackOverflowProtect.ContainsKey(stackKey))
            {
                return false;
            }
            stackOverflowProtect.Add(stackKey, false);

            if (currentChild.ReplaceChildrenOnChange)
            {
                bool mark = UpdateDynamicChildrenRootNode(currentChild, childNode);
                return mark;
            }

            if (childNode.AreChildrenFilled == false || currentChild.AreChildrenFilled == false)
            {
                return false;
            }

            var children = collectedChildren(currentChild);
            var cachedChildren = new HashSet<IECInstance>(UpstreamGrabberList.GetNotLoadrelatedInstances(childNode.ECInstance,
                ((IECNamedValueContainer)currentChild.ECInstance).ClassDefinition));
            //If Child Count not Match, master node update state never get called (due to no new node added).  We have to notify
            //whole branch that set state to dirty and refresh in the queue.
            if (cachedChildren.Count != children.Count)
            {
                // Counts differ. By default this returns true without editing children, so the
                // caller sees the branch as modified.
                return UpdateTrackableCifObjectNode(childNode, cachedChildren, children);
            }
            foreach (var currentChildNode in children)
            {
                // Matching children are checked recursively against their own cached children,
                // with the same node on both sides. A child that differs, or that shows an object
                // recorded in interogatedObjects, gets a property-change refresh.
                if (cachedChildren.Contains(currentChildNode.ECInstance))
                {
                    if (HaveModifiedChildren(currentChildNode, currentChildNode, ref stackOverflowProtect, interogatedObjects, collectedChildren))
                    {
                        currentChildNode.OnPropertyChange(ChangeSetElementState.Modified);
                    }
                    else if (currentChildNode.ObjectReference != null && interogatedObjects.Contains(currentChildNode.ObjectReference))
                    {
                        //Object already localized, apperantly it need update too.
                        currentChildNode.OnPropertyChange(ChangeSetElementState.Modified);
                    }
                }
                else
                {
                    // A fresh child missing from the cache means the branch differs, and the check
                    // stops here.
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Override this method to allow the derived type to do final pass to check whether the changed object shall be tracked by the node.
        /// </summary>
        public virtual bool IsObjectValidForTracking(object changedCLRObject, ChangeSetElementState changeState)
        {
            // Default accepts every change; overrides can drop a change before any tree work
            // happens.
            return true;
        }

        #endregion OnObjectsChange

        #region Hacking Dynamic Object instance

        public virtual bool IsObjectTypeEquivalent(Type tp)
        {
            // Default false. Overrides let ParseChanges and IsReferenceNode accept further types,
            // such as interfaces that the base-class walk cannot reach, or the reference marker
            // type.
            return false;
        }
        #endregion
        #endregion Hub
    }
}
