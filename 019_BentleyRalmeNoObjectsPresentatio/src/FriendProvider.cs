namespace Bentley.RalmeNo.Objects.Presentation
{
    #region using

    using Bentley.RalmeNo.CadSystem.ElementHandlers;
    using Bentley.RalmeNo.Graphics;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.GeometryNET;
    using System.Collections.Generic;

    #endregion

    /// <summary>
    /// Abstract Friend provider.  To provide additional node(s) to a
    /// Navigator Tree node, inherit from this class and register it with 
    /// the FriendsManager.
    /// </summary>
    public abstract class FriendProvider
    {
        /// <summary>
        /// Friends for a Property Descriptor Node 
        /// </summary>
        /// <param name="obj">object</param>
        /// <param name="objectSpace">Current ObjectSpace of the IModel</param>
        /// <returns>Enumerable of children of parent.</returns>
        public virtual System.Collections.IEnumerable GetFriendsForProperties(object obj, IObjectSpace objectSpace)
        {
            // By default there are no friends.
            yield break;
        }

        /// <summary>
        /// Friends for a Property Descriptor Node for the case that objectSpace is in an IModel context.
        /// </summary>
        /// <param name="obj">object</param>
        /// <param name="objectSpace">Current ObjectSpace of the IModel</param>
        /// <returns>Enumerable of children of parent.</returns>
        public virtual System.Collections.IEnumerable GetIModelFriendsForProperties(object obj, IObjectSpace objectSpace)
        {
            return GetFriendsForProperties(obj, objectSpace);
        }

        /// <summary>
        /// Return manipulator friends.
        /// </summary>
        /// <param name="obj">Primary Object</param>
        /// <returns>Enumerable of children of parent.</returns>
        protected virtual IEnumerable<ObjectReference> GetFriendsForManipulators(object obj)
        {
            yield break;
        }

        /// <summary>
        /// Every friend returned has its Parent set to the reference it came from, so callers can
        /// trace the chain back.
        /// </summary>
        internal virtual IEnumerable<ObjectReference> GetFriendsForManipulators(ObjectReference objRef)
        {
            foreach (ObjectReference friend in GetFriendsForManipulators(objRef.Object))
            {
                friend.Parent = objRef;
                yield return friend;
            }
        }

        /// <summary>
        /// Friends for an action list added to a node in a.NET treeview object created by the Navigator
        /// </summary>
        /// <param name="obj">Primary object</param>
        /// <param name="objectSpace"></param>
        /// <returns>Enumerable of children of parent.</returns>
        public virtual System.Collections.IEnumerable GetFriendsForActions(object obj, IObjectSpace objectSpace)
        {
            // By default the object space is ignored; providers that do not need it can override
            // the simpler overload.
            return GetFriendsForActions(obj);
        }

        /// <summary>
        /// Friends for an action list added to a node in a.NET treeview object created by the Navigator
        /// </summary>
        /// <param name="obj">Primary object</param>
        /// <returns>Enumerable of children of parent.</returns>
        public virtual System.Collections.IEnumerable GetFriendsForActions(object obj)
        {
            yield break;
        }

        /// <summary>
        /// Right pane friends
        /// </summary>
        /// <param name="obj">obj</param>
        /// <returns>Enumerable of children of parent.</returns>
        public virtual System.Collections.IEnumerable GetFriendsForNavigation(object obj)
        {
            yield break;
        }

        /// <summary>
        /// Right pane friends
        /// </summary>
        /// <param name="parent">parent of the returned navigator node</param>
        /// <param name="obj">obj</param>
        /// <returns>Enumerable of children of parent.</returns>
        protected virtual IEnumerable<CategoryNavObject> GetNodesForNavigation(NavObject parent, object obj)
        {
            yield break;
        }

        /// <summary>
        /// Internal generator of navigator nodes.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="parent"></param>
        /// <param name="obj"></param>
        /// <param name="visited"></param>
        /// <returns></returns>
        internal IEnumerable<CategoryNavObject> GetNodesForNavigationInternal(IObjectSpace objectSpace, NavObject parent, object obj, System.Collections.IList visited)
        {
            // This provider's own nodes for the object are returned first, then nodes that other
            // providers give for its friends.
            foreach (CategoryNavObject node in GetNodesForNavigation(parent, obj))
                yield return node;

            foreach (object friendObj in GetFriendsForNavigation(obj))
            {
                // visited is shared across the whole walk and checks object equality, so a friend
                // reached twice, or a cycle, is handled only once.
                if (!visited.Contains(friendObj))
                {
                    visited.Add(friendObj);
                    // Unresolved friends are recorded as visited but produce no nodes.
                    if (!objectSpace.IsObjectUnresolved(friendObj))
                    {
                        // Every registered provider, this one included, is asked for nodes for the
                        // friend, but friends of friends are not followed here.
                        var friends = FriendsManager.GetInstance().GetFriendProviders();
                        foreach (var friend in friends)
                        {
                            foreach (var node in friend.GetNodesForNavigation(parent, friendObj))
                                yield return node;
                        }
                    }
                }
            }
        }
    }
}
