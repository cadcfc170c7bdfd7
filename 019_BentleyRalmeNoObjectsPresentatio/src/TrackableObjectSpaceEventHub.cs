/*
 * Routes each object space's ObjectsChanged event to registered listeners, then replays the
 * navigation-tree edits those listeners queued. The first registration for an object space creates
 * a bucket and subscribes the hub to that space. During their OnObjectsChanged callbacks,
 * listeners call the Schedule methods. After every listener has run, PushChanges applies removals
 * first, then detachments, then additions. Entries whose root has tree updates suppressed are kept
 * for a later push, which a tracked root triggers by raising AfterObjectChangedSequence. A change
 * arriving from a disposed space drops that space's bucket.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Operations;
using Bentley.Internal.ECObjects;
using Bentley.Internal.ECObjects.PerformanceCounting;

namespace Bentley.RalmeNo.Objects.Presentation
{
	class TrackableObjectSpaceEventHub
	{
		/// <summary>
		/// Created on the first GetInstance call; buckets and handlers refer to it directly, so
		/// GetInstance must run before any tracking.
		/// </summary>
		static TrackableObjectSpaceEventHub s_instance;
		Dictionary<IObjectSpace, TrackableObjectSpaceEventHubBucket> m_buckets;

		/// <summary>
		/// The space must already be tracked: GetBucket returns null for an unknown space and the
		/// bucket is dereferenced without a check.
		/// </summary>
		internal void RemoveNodeReference(IObjectSpace objectSpace, NavObject o)
		{
			var bucket = GetBucket(objectSpace);
			bucket.RemoveNodeReference(o);
		}



		/// <summary>
		/// Queued entries take effect only in PushChanges; this overload leaves moved at
		/// Int32.MinValue and reference false.
		/// </summary>
		internal void ScheduleNodeAddition(NavObject nav, object obj)
		{
			var navCache = new NavObjectCache(nav, obj);
			m_newNodes.Add(navCache);
		}

		/// <summary>
		/// A moveIndex makes PushChanges use the indexed AddAsChild overload when the object is not
		/// a NavObject.
		/// </summary>
		internal void ScheduleNodeAddition(NavObject nav, object obj, int moveIndex)
		{
			var navCache = new NavObjectCache(nav, obj, moveIndex);
			m_newNodes.Add(navCache);
		}

		/// <summary>
		/// A true reference makes PushChanges re-add all of nav's explorer children instead of
		/// adding obj.
		/// </summary>
		internal void ScheduleNodeAddition(NavObject nav, object obj, bool reference)
		{
			var navCache = new NavObjectCache(nav, obj, reference);
			m_newNodes.Add(navCache);
		}

		/// <summary>
		/// Merges with the addition queue. A new child overwrites a queued NavObject entry whose
		/// parent shares nav's UniqueTypeName and whose type-name-plus-name key matches; otherwise
		/// the child is appended. Example: a queued child of type "T" named "a" and a new child
		/// "T","a" both give "Ta", so the queued entry is retargeted rather than duplicated.
		/// </summary>
		internal void ScheduleNodesAddition(NavObject nav, IList<NavObject> newNodes)
		{
			foreach (var newNodeChild in newNodes)
			{
				bool canReplace = false;
				for (int j = 0; j < m_newNodes.Count; j++)
				{
					var childNodeCahce = m_newNodes[j];
					if (childNodeCahce.navNode.UniqueTypeName != nav.UniqueTypeName || !(childNodeCahce.civilObject is NavObject))
					{
						continue;
					}
					// Only queued entries under a matching parent that hold a NavObject reach here.
					string name = (childNodeCahce.civilObject as NavObject).UniqueTypeName + (string.IsNullOrEmpty((childNodeCahce.civilObject as NavObject).Name) ? "" : (childNodeCahce.civilObject as NavObject).Name);
					// A null or empty Name adds nothing, so unnamed children of one type share a
					// key.
					string newName = newNodeChild.UniqueTypeName + (string.IsNullOrEmpty(newNodeChild.Name) ? "" : newNodeChild.Name);

					// The assignment records the comparison; the break keeps canReplace true after
					// a match.
					if (canReplace = (name == newName))
					{
						m_newNodes[j].navNode = nav;
						m_newNodes[j].civilObject = newNodeChild;
						break;
					}
				}

				if (canReplace == false)
				{
					ScheduleNodeAddition(nav, newNodeChild);
				}
			}
		}

		/// <summary>
		/// PushChanges casts obj to NavObject and passes it to RemoveChild.
		/// </summary>
		internal void ScheduleNodeDeletion(NavObject nav, object obj)
		{
			var navCache = new NavObjectCache(nav, obj);
			m_removedNodes.Add(navCache);
		}

		internal void ScheduleNodeDeletion(NavObject nav, object obj, bool reference)
		{
			var navCache = new NavObjectCache(nav, obj, reference);
			m_removedNodes.Add(navCache);
		}

		/// <summary>
		/// Detached entries go through PartialRemoveChild rather than RemoveChild.
		/// </summary>
		internal void ScheduleNodeDetachment(NavObject nav, object obj)
		{
			var navCache = new NavObjectCache(nav, obj);
			m_detachedNodes.Add(navCache);
		}

		internal static TrackableObjectSpaceEventHub GetInstance()
		{
			if (s_instance == null)
			{
				s_instance = new TrackableObjectSpaceEventHub();
				s_instance.m_buckets = new Dictionary<IObjectSpace, TrackableObjectSpaceEventHubBucket>();
			}

			return s_instance;
		}

		/// <summary>
		/// Returns null for untracked spaces instead of throwing, so callers must check.
		/// </summary>
		private TrackableObjectSpaceEventHubBucket GetBucket(IObjectSpace objectSpace)
		{
			if (m_buckets.ContainsKey(objectSpace))
				return m_buckets[objectSpace];

			return null;
		}

		/// <summary>
		/// ancestorNode must be non-null. Either the ancestor itself or its Root is tracked for
		/// end-of-sequence pushes, whichever implements ISequenceOfChange.
		/// </summary>
		internal void AddTrackedObjectSpaceAndNode(IObjectSpace objectSpace, IOnObjectsChanged node, NavObject ancestorNode)
		{
			var bucket = GetBucket(objectSpace);

			if (bucket == null)
			{
				var b = new TrackableObjectSpaceEventHubBucket(objectSpace);
				s_instance.m_buckets.Add(objectSpace, b);
				objectSpace.ObjectsChanged += s_instance.ObjectSpace_ObjectsChanged;
				bucket = b;

			}

			if (ancestorNode is ISequenceOfChange ancestorSequence)
			{
				ancestorSequence.AfterObjectChangedSequence += s_instance.ObjectSpace_AfterObjectChangedSequence;
				bucket.TrackedRoot.Add(ancestorSequence);
			}
			else if (ancestorNode.Root != null)
			{
				var rootSequence = ancestorNode.Root as ISequenceOfChange;
				if (rootSequence != null)
				{
					rootSequence.AfterObjectChangedSequence += s_instance.ObjectSpace_AfterObjectChangedSequence;
					bucket.TrackedRoot.Add(rootSequence);
				}
			}

			bucket.Interested.Add(node);
		}

		/// <summary>
		/// Ignores senders that are not tracked object spaces.
		/// </summary>
		void ObjectSpace_ObjectsChanged(object sender, ObjectsChangedEventArgs e)
		{
			var os = sender as IObjectSpace;
			if (os == null)
				return;

			var bucket = GetBucket(os);
			if (bucket == null)
				return;

			if (os is IObjectSpace o)
			{
				// A disposed space's bucket is torn down and removed, and no push happens on this
				// event.
				if (o.IsDisposed)
				{
					bucket.Dispose();
					m_buckets.Remove(o);
					return;
				}
			}

			try
			{
				// Listeners may remove themselves through RemoveNodeReference, so iteration runs
				// over a copy.
				foreach (var interest in new List<IOnObjectsChanged>(bucket.Interested)) //enumeration may be changed during iteration
				{
					interest.OnObjectsChanged(os, e);
				}
			}
			catch
			{
				// If a listener throws, the remaining listeners are skipped. All queued edits are
				// then discarded, including ones delayed from earlier pushes.
				m_removedNodes.Clear();
				m_detachedNodes.Clear();
				m_newNodes.Clear();
			}

			PushChanges();
		}

		/// <summary>
		/// Applies queued edits in the order removals, detachments, additions. Each list is
		/// replaced by its delayed entries, so suppressed edits are retried on the next push in
		/// their original order.
		/// </summary>
		void PushChanges()
		{
			var delayedRemovedNodes = new List<NavObjectCache>();
			var delayedDetachedNodes = new List<NavObjectCache>();
			var delayedNewNodes = new List<NavObjectCache>();

			//replay
			foreach (var nodeCahce in m_removedNodes)
			{
				// While the root suppresses tree updates, the entry is held back rather than
				// applied.
				if ((nodeCahce.navNode.Root != null) && (nodeCahce.navNode.Root.IsTreeUpdateSupressed()))
				{
					delayedRemovedNodes.Add(nodeCahce);
					continue;
				}

				var child = nodeCahce.civilObject as NavObject;
				nodeCahce.navNode.RemoveChild(child);
			}

			foreach (var nodeCahce in m_detachedNodes)
			{
				if ((nodeCahce.navNode.Root != null) && (nodeCahce.navNode.Root.IsTreeUpdateSupressed()))
				{
					delayedDetachedNodes.Add(nodeCahce);
					continue;
				}

				var child = nodeCahce.civilObject as NavObject;
				nodeCahce.navNode.PartialRemoveChild(child);
			}
			// Only the first reference entry in a push re-adds the parent's explorer children.
			// Later reference entries fall to the else branch and add their own object.
			bool replaceOld = false;
			foreach (var nodeCahce in m_newNodes)
			{
				if ((nodeCahce.navNode.Root != null) && (nodeCahce.navNode.Root.IsTreeUpdateSupressed()))
				{
					delayedNewNodes.Add(nodeCahce);
					continue;
				}

				var childToAdd = nodeCahce.civilObject as NavObject;
				// Non-NavObject objects are added by index when moved was set, otherwise plainly.
				if (childToAdd != null || nodeCahce.reference == true)
				{
					if (nodeCahce.reference && !replaceOld)
					{
						var childItems = nodeCahce.navNode.GetAllChildren(ChildrenType.Explorer);
						foreach (var childItem in childItems)
						{
							nodeCahce.navNode.AddAsChild(childItem, true);
						}
						replaceOld = true;
					}
					else
					{
						nodeCahce.navNode.AddAsChild(childToAdd, true);
					}
				}
				else if (nodeCahce.moved != Int32.MinValue)
				{
					nodeCahce.navNode.AddAsChild(nodeCahce.civilObject, true, true, nodeCahce.moved);
				}
				else
				{
					nodeCahce.navNode.AddAsChild(nodeCahce.civilObject, true);
				}
			}

			// Schedule calls made after this point append behind the retained delayed entries.
			m_removedNodes = delayedRemovedNodes;
			m_detachedNodes = delayedDetachedNodes;
			m_newNodes = delayedNewNodes;
		}

		/// <summary>
		/// Builds a description for each queued edit and keeps each description once. For
		/// non-NavObject additions, it reads a public Name property by reflection and falls back to
		/// "????".
		/// </summary>
		void _debug_CheckAllChanges()
		{
			Dictionary<string, NavObjectCache> dups = new Dictionary<string, NavObjectCache>();
			foreach (var removedNode in m_removedNodes)
			{
				var childToAdd = removedNode.civilObject as NavObject;
				string name = "Deleted:::" + childToAdd.GetName() + ":::From:::" + removedNode.navNode.GetName();
				if (!dups.ContainsKey(name))
				{
					dups.Add(name, removedNode);
				}
			}

			foreach (var removedNode in m_detachedNodes)
			{
				var childToAdd = removedNode.civilObject as NavObject;
				string name = "PartiallyDeleted:::" + childToAdd.GetName() + ":::From:::" + removedNode.navNode.GetName();
				if (!dups.ContainsKey(name))
				{
					dups.Add(name, removedNode);
				}
			}

			foreach (var nodeCahce in m_newNodes)
			{
				var childToAdd = nodeCahce.civilObject as NavObject;
				string name = string.Empty;
				if (childToAdd != null)
				{
					name = "Added:::" + childToAdd.GetName() + ":::Into:::" + nodeCahce.navNode.GetName();
				}
				else
				{
					string childName = string.Empty;
					if (nodeCahce.civilObject != null)
					{
						PropertyInfo pi = nodeCahce.civilObject.GetType().GetProperty("Name");
						if (pi != null)
							childName = (string)pi.GetValue(nodeCahce.civilObject);
					}
					if (string.IsNullOrEmpty(childName))
						childName = "????";
					if (nodeCahce.moved != Int32.MinValue)
						name = "Added (Moved):::" + childName + ":::Into:::" + nodeCahce.navNode.GetName();
					else
						name = "Added (Not Moved):::" + childName + ":::Into:::" + nodeCahce.navNode.GetName();
					if (!dups.ContainsKey(name))
					{
						dups.Add(name, nodeCahce);
					}
				}
			}

			foreach (string key in dups.Keys)
			{
			}
		}

		/// <summary>
		/// A root finishing its change sequence gives delayed edits another chance to apply.
		/// </summary>
		void ObjectSpace_AfterObjectChangedSequence(object sender, EventArgs e)
		{
			PushChanges();
		}

		/// <summary>
		/// One queued edit: a parent node and the object to add or remove. moved holds
		/// Int32.MinValue when no index was given.
		/// </summary>
		class NavObjectCache
		{
			internal NavObject navNode;
			internal object civilObject;
			internal int moved;
			internal bool reference;
			internal NavObjectCache(NavObject nav, object obj)
			{
				moved = Int32.MinValue;
				navNode = nav;
				civilObject = obj;
				reference = false;
			}
			internal NavObjectCache(NavObject nav, object obj, int movedIndex)
				: this(nav, obj)
			{ moved = movedIndex; }
			internal NavObjectCache(NavObject nav, object obj, bool isReference)
				: this(nav, obj)
			{ reference = isReference; }

		}
		/// <summary>
		/// Per-object-space state: the listeners notified on change and the roots whose sequence
		/// events trigger pushes.
		/// </summary>
		internal class TrackableObjectSpaceEventHubBucket : IDisposable
		{
			internal HashSet<ISequenceOfChange> TrackedRoot = new HashSet<ISequenceOfChange>();
			internal HashSet<IOnObjectsChanged> Interested = new HashSet<IOnObjectsChanged>();
			internal TrackableObjectSpaceEventHubBucket(IObjectSpace objectSpace)
			{
				TrackedObjectSpace = objectSpace;
			}

			internal IObjectSpace TrackedObjectSpace { get; private set; }
			/// <summary>
			/// Unsubscribes the hub from every tracked root before clearing both sets.
			/// </summary>
			public void Dispose()
			{
				foreach (var root in TrackedRoot)
				{
					root.AfterObjectChangedSequence -= s_instance.ObjectSpace_AfterObjectChangedSequence;
				}

				TrackedRoot.Clear();
				Interested.Clear();
			}

			/// <summary>
			/// Forgets the node as a listener and, if it is a tracked root, unsubscribes from its
			/// sequence event.
			/// </summary>
			internal void RemoveNodeReference(NavObject o)
			{
				var interest = o as IOnObjectsChanged;
				if (interest != null && Interested.Contains(interest))
				{
					Interested.Remove(interest);
				}

				var root = o as ISequenceOfChange;
				if (root != null && TrackedRoot.Contains(root))
				{
					TrackedRoot.Remove(root);
					root.AfterObjectChangedSequence -= s_instance.ObjectSpace_AfterObjectChangedSequence;
				}
			}

		}

		/// <summary>
		/// Filled by the Schedule methods and replaced wholesale by PushChanges.
		/// </summary>
		IList<NavObjectCache> m_newNodes = new List<NavObjectCache>();
		IList<NavObjectCache> m_removedNodes = new List<NavObjectCache>();
		IList<NavObjectCache> m_detachedNodes = new List<NavObjectCache>();

		/// <summary>
		/// Implemented by nodes that react to object-space changes, typically by calling the
		/// Schedule methods.
		/// </summary>
		public interface IOnObjectsChanged
		{
			void OnObjectsChanged(IObjectSpace sender, ObjectsChangedEventArgs e);
		}
	}
}
