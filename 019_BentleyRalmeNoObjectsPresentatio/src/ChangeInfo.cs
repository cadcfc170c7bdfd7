/*
 * Keeps a record of reported object changes and extends each modified or deleted change to the
 * cached tree nodes above it. ChangeInfo holds one change: its type, key, state and CLR object.
 * UpstreamGrabberList collects these changes. For a modified or deleted object, it searches the
 * cached navigator tree depth first from the root node until it reaches a pooled node for that
 * object. It then appends a Modified entry for each node with an ObjectReference on the path
 * between the root and that node. Child lookups read only relationship collections that report
 * themselves initialized.
 */
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.EC.Persistence;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public abstract partial class TrackableModelTreeNode<T> : NavObject, TrackableObjectSpaceEventHub.IOnObjectsChanged
        where T : class
    {
        internal class ChangeInfo
        {
            internal Type ObjectType;
            /// <summary>
            /// Null for the marker change built for a reference attach, which IsReferenceNode
            /// relies on to recognize it.
            /// </summary>
            internal ObjectKey ObjectKey;
            internal ChangeSetElementState Action;
            /// <summary>
            /// The changed object itself; null for a deleted relationship target, and a marker
            /// instance for reference attach changes.
            /// </summary>
            internal object CLRObject;

            internal ChangeInfo(Type objectTypeChanged, ObjectKey objKeyChanged, ChangeSetElementState changeState, object changedCLRObject)
            {
                ObjectType = objectTypeChanged;
                ObjectKey = objKeyChanged;
                Action = changeState;
                CLRObject = changedCLRObject;
            }
        }

        internal class UpstreamGrabberList : List<ChangeInfo>
        {
            internal void AddChange(ChangeInfo info, IObjectSpace objectSpace, NavObject rootNode)
            {
                this.Add(info);
                // Only Modified and Deleted changes pull in their ancestors; New changes are
                // placed later by the parent search in ParseChanges.
                if (info.Action == ChangeSetElementState.Modified || info.Action == ChangeSetElementState.Deleted)
                {
                    var collectedChildren = new Dictionary<string, Object>();
                    // GetNavObjects may return several pooled nodes for one key, and each is
                    // searched for separately.
                    var cachedNodes = NavigatorNodePool.Instance.GetNavObjects(rootNode.TreeProviderName, objectSpace, info.ObjectKey);
                    foreach (var node in cachedNodes)
                    {
                        // The visited set is reset for each pooled node, so every one gets its own
                        // full walk from the root.
                        collectedChildren.Clear();
                        // The target is identified by the pooled node's instance id, but the walk
                        // always starts at the root node.
                        ParseCachedChildren(rootNode, node.ECInstance.InstanceId, objectSpace, collectedChildren);
                    }
                }
            }
            /// <summary>
            /// Depth-first search below parentNode for the node whose instance id equals
            /// stoppingFlag; returns true once found. On the way back out, each ancestor on the
            /// found path appends a Modified change for its ObjectReference, deepest first. For
            /// root, A, B, target: B is added, then A. The root and the target are not added.
            /// </summary>
            private bool ParseCachedChildren(NavObject parentNode, String stoppingFlag, IObjectSpace objectSpace, Dictionary<string, object> parsedNodes)
            {
                var cachedChildren = GetNotLoadrelatedInstances(parentNode.ECInstance, ((IECNamedValueContainer)(parentNode.ECInstance)).ClassDefinition);
                foreach (var cachedChild in cachedChildren)
                {
                    var instChild = cachedChild as LightweightInstance;
                    if (instChild != null)
                    {
                        var currentNode = instChild.InstanceData as NavObject;
                        if (currentNode != null)
                        {
                            // Each instance id is visited at most once per walk, so repeated
                            // branches are not searched again.
                            if (parsedNodes.ContainsKey(instChild.InstanceId) == false)
                            {
                                parsedNodes.Add(instChild.InstanceId, currentNode);
                                if (currentNode.ECInstance.InstanceId.Equals(stoppingFlag))
                                {
                                    return true;
                                }
                                // The search only descends into nodes whose children are already
                                // filled.
                                if (currentNode.AreChildrenFilled)
                                {
                                    if (ParseCachedChildren(currentNode, stoppingFlag, objectSpace, parsedNodes))
                                    {
                                        if (currentNode.ObjectReference != null)
                                            this.Add(new ChangeInfo(currentNode.ObjectReference.GetType(), objectSpace.GetObjectKey(currentNode.ObjectReference), ChangeSetElementState.Modified, currentNode.ObjectReference));
                                        return true;
                                    }
                                }
                            }
                        }
                    }
                }
                return false;
            }

            /// <summary>
            /// Returns the forward NavObjectToNavObject related instances of the given class. It
            /// returns an empty list when the collection is a PresentationECRelationshipCollection
            /// that reports it is not initialized; other collection types are always queried.
            /// </summary>
            internal static IEnumerable<IECInstance> GetNotLoadrelatedInstances(IECInstance parentInstance, IECClass classDefinition)
            {
                var relatedInstances = parentInstance.GetRelationshipInstances();
                IEnumerable<IECInstance> allRelatedChildrenInstances = new List<IECInstance>();
                var dynRel = relatedInstances as PresentationECRelationshipCollection;
                if (dynRel == null || dynRel.IsInitialized())
                {
                    allRelatedChildrenInstances = relatedInstances.GetRelatedInstances(
                        ObjectHandlerManager.Instance.NavObjectToNavObject, RelatedInstanceDirection.Forward, classDefinition
                        );
                }
                return allRelatedChildrenInstances;
            }
            /// <summary>
            /// Same query without the initialization check, so the collection is read whatever its
            /// state.
            /// </summary>
            internal static IEnumerable<IECInstance> GetRelatedInstances(IECInstance parentInstance, IECClass classDefinition)
            {
                return parentInstance.GetRelationshipInstances().GetRelatedInstances(
                    ObjectHandlerManager.Instance.NavObjectToNavObject, RelatedInstanceDirection.Forward, classDefinition
                    );
            }
        }
    }
}
