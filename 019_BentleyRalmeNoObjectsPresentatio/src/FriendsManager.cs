/*
 * Gathers, for a given object, the objects linked to it as friends and merges their data into the
 * caller's collections: EC property instances, manipulator controls, in-place actions, property
 * filter results and navigator child nodes. Each query asks two sources in turn. First it asks the
 * object's own handler from ObjectHandlerManager, then every FriendProvider registered with the
 * shared instance, and results from both go into the same output list. Property and manipulator
 * gathering recurse into friends of friends, and for properties a caller-supplied visitedObjects
 * list stops repeats and cycles. Registered providers stay in place until Reset clears them.
 */
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.Presentation
   {
   internal class FriendsManager
      {
      /// <summary>
      /// Extra friend sources consulted by every query after the object's own handler, in
      /// registration order.
      /// </summary>
      private List<FriendProvider> m_friendProviders = new List<FriendProvider>();
      private static FriendsManager s_instance;

      /// <summary>
      /// Lazily creates one shared instance on first call and returns the same object afterwards,
      /// so all registrations land in one list.
      /// </summary>
      public static FriendsManager GetInstance ()
         {
         if (s_instance == null)
            s_instance = new FriendsManager ();

         return s_instance;
         }

      /// <summary>
      /// Returns the list itself rather than a copy, so later registrations or a Reset are seen by
      /// anyone holding the result.
      /// </summary>
      public IEnumerable<FriendProvider> GetFriendProviders ()
         {
         return m_friendProviders;
         }

      /// <summary>
      /// Duplicates are not checked, so registering the same provider twice makes its friends be
      /// processed twice per query.
      /// </summary>
      public void RegisterFriendProvider (FriendProvider friendProvider)
         {
         m_friendProviders.Add (friendProvider);
         }

      public void Reset ()
         {
         m_friendProviders.Clear ();
         }

      /// <summary>
      /// Adds the EC instances of each friend in the sequence, then recurses into that friend's own
      /// friends through the public overload. This method only reads visitedObjects; a friend
      /// becomes visited when the recursive call marks it, which happens after its instance was
      /// added here.
      /// </summary>
      private void AddPropertiesOfFriends (IObjectSpace objectSpace, System.Collections.IEnumerable friends, ECObjects.Instance.ECInstanceList ecInstanceList, IList<object> visitedObjects, bool considerForIModel)
         {
         if (friends == null)
            return;

         foreach (var friend in friends)
            {
            // Skipping already visited friends means a friend reached through two paths
            // contributes its instances once.
            if (friend == null || visitedObjects.Contains (friend))
               continue;

            object objectKeyObject = friend;
            object effectiveObject = friend;
            // A substitute splits identity from content: its key object decides whether the friend
            // is resolved, while its effective object supplies extended properties.
            PresentedObjectSubsitute substitute = friend as PresentedObjectSubsitute;
            if (null != substitute)
               {
               objectKeyObject = substitute.ObjectKeyObject;
               effectiveObject = substitute.EffectiveObject;
               }

            if (!ObjectHandlerManager.Instance.IsResolved (objectSpace, objectKeyObject))
               {
               continue;
               }

            // The instance is requested for the friend as given, which may be the substitute
            // itself, not its effective object.
            ObjectHandlerManager.Instance.GetObjectECInstance (objectSpace, friend, ecInstanceList);

            PropertiesProvider friendProvider = ObjectHandlerManager.Instance.GetExtendedPropertiesProvider (effectiveObject);
            if (null != friendProvider)
               {
               // Extended properties go into a separate list first so each instance can be checked
               // and de-duplicated before it joins the caller's list.
               ECObjects.Instance.ECInstanceList fecInstanceList = new ECObjects.Instance.ECInstanceList ();
               friendProvider.GetProperties (objectSpace, effectiveObject, fecInstanceList);

               foreach (var fecInstance in fecInstanceList)
                  {
                  ObjectHandlerManager.Instance.CheckInstance (fecInstance);
                  // Lightweight-class instances are always appended; any other instance is
                  // appended only if ecInstanceList does not already contain it.
                  if (fecInstance.ClassDefinition is ECObjects.Lightweight.LightweightClass || !ecInstanceList.Contains (fecInstance))
                     {
                     ecInstanceList.Add (fecInstance);
                     }
                  }
               }
            // Recursion depth follows the friend chain. For example, A→B→C adds B's and C's
            // instances, and C's walk stops at any object already marked visited.
            AddPropertiesOfFriends (objectSpace, friend, ecInstanceList, visitedObjects, considerForIModel);
            }
         }                                                                                   

      /// <summary>
      /// Entry point for property gathering. It marks obj visited before exploring, so a cycle such
      /// as A→B→A ends when A is met again. The instances of obj itself are not added here, only
      /// those of its friends. considerForIModel picks the iModel friend sets instead of the
      /// ordinary ones, for both the handler and every registered provider.
      /// </summary>
      public void AddPropertiesOfFriends (IObjectSpace objectSpace, object obj, ECObjects.Instance.ECInstanceList ecInstanceList, IList<object> visitedObjects, bool considerForIModel)
         {
         if (visitedObjects.Contains (obj))
            return;

         visitedObjects.Add (obj);

         var provider = ObjectHandlerManager.Instance.GetObjectHandler (obj);
         if (null != provider)
            {
            if (considerForIModel)
               AddPropertiesOfFriends (objectSpace, provider.GetIModelFriendsForProperties (objectSpace, obj), ecInstanceList, visitedObjects, considerForIModel);
            else
               AddPropertiesOfFriends (objectSpace, provider.GetFriendsForProperties (objectSpace, obj), ecInstanceList, visitedObjects, considerForIModel);
            }

         foreach (var friendProvider in GetFriendProviders ())
            {
            System.Collections.IEnumerable friends = null;
            if (considerForIModel)
               friends = friendProvider.GetIModelFriendsForProperties (obj, objectSpace);
            else
               friends = friendProvider.GetFriendsForProperties (obj, objectSpace);

            AddPropertiesOfFriends (objectSpace, friends, ecInstanceList, visitedObjects, considerForIModel);
            }
         }

      /// <summary>
      /// Adds manipulator controls for each friend and recurses into friends of friends. Unlike
      /// property gathering, no visited list is kept here.
      /// </summary>
      private void AddManipulatorControlsOfFriends (IObjectSpace objectSpace, IEnumerable<ObjectReference> friends, ComplexManipulatorBase.ComplexManipulatorControlCache manipulator, ECObjects.Instance.ECInstanceList ecInstances)
         {
         if (null == friends)
            return;

         foreach (var friend in friends)
            {
            if (null == friend.Object)
               continue;

            // add the friends manipulator controls to the collection
            ObjectHandlerManager.Instance.AddManipulatorControlsOfObject (objectSpace, friend, manipulator, ecInstances);

            // recursively calls this function to deal with friend of friend
            AddManipulatorControlOfFriends (objectSpace, friend, manipulator, ecInstances);
            }
         }

      /// <summary>
      /// Collects the friends' controls into a temporary cache first, so that each control can be
      /// passed through FilterManipulatorControl for obj before it reaches the caller's cache.
      /// </summary>
      public void AddManipulatorControlOfFriends (IObjectSpace objectSpace, ObjectReference objRef, ComplexManipulatorBase.ComplexManipulatorControlCache manipulator, ECObjects.Instance.ECInstanceList ecInstances)
         {
         var obj = objRef.Object;
         var provider = ObjectHandlerManager.Instance.GetObjectHandler (obj);

         var tempManipulator = new ComplexManipulatorBase.ComplexManipulatorControlCache (null);
         if (null != provider)
            {
            // A handler that needs a context is not asked now; the object and handler pair is
            // added to the caller's cache instead.
            if (provider.RequiresContextToGatherFriendsForManipulators)
               manipulator.Add (objRef, provider);
            else
               AddManipulatorControlsOfFriends (objectSpace, provider.GetFriendsForManipulatorsInternal (objectSpace, objRef), tempManipulator, ecInstances);
            }

         foreach (var friendProvider in GetFriendProviders ())
            {
            AddManipulatorControlsOfFriends (objectSpace, friendProvider.GetFriendsForManipulators (objRef), tempManipulator, ecInstances);
            }

         // FilterManipulatorControl returning true drops the control.
         foreach (ManipulatorControl control in tempManipulator)
            {
            if (ObjectHandlerManager.Instance.FilterManipulatorControl (obj, control))
               continue;

            manipulator.Add (control);
            }

         // Pairs deferred while gathering friends, including those deferred deeper in the
         // recursion, are copied to the caller's cache without filtering.
         foreach (var objHandlerPair in tempManipulator.DelayedProviders)
            manipulator.Add (objHandlerPair.Key, objHandlerPair.Value);
         }

      /// <summary>
      /// Gathers the friends that hdl reports for the given context and adds their controls
      /// straight into manipulator, with no temporary cache and no filter step.
      /// </summary>
      public void AddContextManipulators (ObjectHandler hdl, IObjectSpace objectSpace, ObjectReference objRef, ComplexManipulatorBase.ComplexManipulatorControlCache manipulator, ECObjects.Instance.ECInstanceList ecInstances, IManipulatorContext context)
         {
         IEnumerable<ObjectReference> friends = hdl.GetFriendsForManipulatorsWithContext (objectSpace, objRef, context);
         AddManipulatorControlsOfFriends (objectSpace, friends, manipulator, ecInstances);
         }

      /// <summary>
      /// Adds the action lists of each friend, keyed by the friend's object key combined with the
      /// view rotation. Null friends and friends for which no object key is found are skipped.
      /// </summary>
      private void AddActionListOfFriends (System.Collections.IEnumerable friends, List<InPlaceAction> inPlaceAction, IObjectSpace objectSpace, Graphics.ViewRotationType viewRotation)
         {
         if (friends == null)
            return;

         foreach (var friend in friends)
            {
            if (null == friend)
               continue;

            var objKeyFromFriend = ObjectHandlerManager.Instance.GetObjectKeyFromObject (objectSpace, friend);
            if (objKeyFromFriend != null)
               ObjectHandlerManager.Instance.AddActionListOfObjects (friend, inPlaceAction, objectSpace, new ViewLocatedObjectKeyHolder (objKeyFromFriend, viewRotation), false);
            }
         }

      /// <summary>
      /// Uses the handler's action friends first, then each registered provider's. Nothing here
      /// tracks visited objects or recurses.
      /// </summary>
      public void AddActionListOfFriends (IObjectSpace objectSpace, object obj, Graphics.ViewRotationType viewRotation, List<InPlaceAction> inPlaceActionList)
         {
         var provider = ObjectHandlerManager.Instance.GetObjectHandler (obj);
         if (null != provider)
            {
            System.Collections.IEnumerable friends = provider.GetFriendsForActions (objectSpace, obj);
            AddActionListOfFriends (friends, inPlaceActionList, objectSpace, viewRotation);
            }

         foreach (var friendProvider in GetFriendProviders ())
            {
            System.Collections.IEnumerable friends = friendProvider.GetFriendsForActions (obj, objectSpace);
            AddActionListOfFriends (friends, inPlaceActionList, objectSpace, viewRotation);
            }
         }

      /// <summary>
      /// Registers navObject in the navigator node pool under the object key of each resolved
      /// friend, while navObject reports it is not yet in the pool. When includePropertiesOfFriends
      /// is set, it also adds the friends' properties, always using the ordinary friend sets rather
      /// than the iModel ones.
      /// </summary>
      public void AddPropertiesOfFriends (NavObject navObject, bool includePropertiesOfFriends, ECObjects.Instance.ECInstanceList ecInstancelist, IList<object> visitedObjects)
         {
         var obj = navObject.ObjectReference;
         var objectSpace = navObject.ObjectSpace;

         var provider = ObjectHandlerManager.Instance.GetObjectHandler (obj);
         if (null != provider)
            {
            System.Collections.IEnumerable friends = provider.GetFriendsForProperties (objectSpace, obj);
            if (friends != null)
               {
               foreach (var friend in friends)
                  {
                  if (!ObjectHandlerManager.Instance.IsResolved (objectSpace, friend))
                     continue;

                  ObjectKey key = ObjectHandlerManager.Instance.GetObjectKeyFromObject (objectSpace, friend);
                  // InPool is read anew for every friend, so whether later friends are registered
                  // depends on what the pool Add does to that flag.
                  if (!navObject.InPool)
                     {
                     NavigatorNodePool.Instance.Add (navObject.TreeProviderName, objectSpace, key, navObject);
                     }
                  }

               if (includePropertiesOfFriends)
                  AddPropertiesOfFriends (objectSpace, friends, ecInstancelist, visitedObjects, false);
                 }

              }

         foreach (var friendProvider in GetFriendProviders ())
            {
            System.Collections.IEnumerable friends = friendProvider.GetFriendsForProperties (obj, objectSpace);
            if (friends != null)
               {
               foreach (var friend in friends)
                  {
                  if (friend == null || !ObjectHandlerManager.Instance.IsResolved (objectSpace, friend))
                     continue;

                  ObjectKey key = ObjectHandlerManager.Instance.GetObjectKeyFromObject (objectSpace, friend);
                  if (!navObject.InPool)
                     {
                     NavigatorNodePool.Instance.Add (navObject.TreeProviderName, objectSpace, key, navObject);
                     }
                  }

               if (includePropertiesOfFriends)
                  AddPropertiesOfFriends (objectSpace, friends, ecInstancelist, visitedObjects, false);
               }
            }
         }

      /// <summary>
      /// Runs every property provider of every resolved friend against the property and accumulates
      /// the outcome in returnValue through the ref argument. The method returns at the first
      /// False, so later providers and friends are not asked. When hdl is null, only the registered
      /// providers supply friends. Friends of friends are not visited.
      /// </summary>
      public void CheckPropertyProviderFilters (IObjectSpace objectSpace, ref ECObjects.UI.PresentationFilterReturnValue returnValue, ObjectHandler hdl, object obj, string requestor, string controlType, string propertyEnabler, string category, string stateFileName, ECObjects.Instance.IECPropertyValue propertyValue, ECObjects.Instance.ECInstanceListSet instanceListSet)
         {
         System.Collections.IEnumerable friends = null == hdl ? null : hdl.GetFriendsForProperties (objectSpace, obj);
         if (friends != null)
            {
            foreach (var friend in friends)
               {
               if (null == friend || !ObjectHandlerManager.Instance.IsResolved (objectSpace, friend))
                  continue;

               foreach (var propertyProvider in ObjectHandlerManager.Instance.GetPropertyProviders (friend))
                  {
                  propertyProvider.InternalFilterProperty (ref returnValue, friend, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);

                  if (returnValue == ECObjects.UI.PresentationFilterReturnValue.False)
                     return;
                  }
               }
            }

         foreach (var friendProvider in GetFriendProviders ())
            {
            friends = friendProvider.GetFriendsForProperties (obj, objectSpace);
            if (friends == null)
               continue;

            foreach (var friend in friends)
               {
               if (null == friend || !ObjectHandlerManager.Instance.IsResolved (objectSpace, friend))
                  continue;

               foreach (var propertyProvider in ObjectHandlerManager.Instance.GetPropertyProviders (friend))
                  {
                  propertyProvider.InternalFilterProperty (ref returnValue, friend, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);

                  if (returnValue == ECObjects.UI.PresentationFilterReturnValue.False)
                     return;
                  }
               }
            }
         }

      /// <summary>
      /// Builds navigator children for obj from each registered provider's category nodes. A named
      /// node is a folder that is added itself. An unnamed node is flattened: its children are
      /// added directly under parent.
      /// </summary>
      public void GetNodesForNavigation (IObjectSpace objectSpace, NavObject parent, ChildrenType childrenType, List<NavObject> childNodeArray, object obj)
         {
         // objlist starts with obj and is handed to every provider, so providers share one list
         // across the loop.
         System.Collections.IList objlist = new System.Collections.ArrayList ();
         objlist.Add (obj);
         foreach (var friendProvider in GetFriendProviders ())
            {
            foreach (CategoryNavObject navigation in friendProvider.GetNodesForNavigationInternal (objectSpace, parent, obj, objlist))
               {
               string name = navigation.GetName ();

               if (!string.IsNullOrEmpty (name))
                  {
                  // that was a folder node
                  if (navigation.InPool)
                     {
                     // A node already in the pool is reused as is, without being initialized
                     // again.
                     childNodeArray.Add (navigation);
                     }
                  else
                     {
                     bool alreadyAdded = false;
                     // Walks from parent up through every ancestor. If any child of this folder
                     // equals an ancestor's object reference (compared with ==), the folder is
                     // skipped so the tree does not loop back into itself.
                     foreach (var child in navigation.GetChildren (childrenType))
                        {
                        NavObject cachingNavigationObject = parent;
                        do
                           {
                           if (cachingNavigationObject.ObjectReference == child)
                              {
                              alreadyAdded = true;
                              break;
                              }
                           cachingNavigationObject = cachingNavigationObject.Parent;
                           }
                        while (cachingNavigationObject != null);
                        }

                     if (!alreadyAdded)
                        {
                        // The folder keeps its own object reference when it has one and otherwise
                        // takes obj. It is then pooled under that object's key.
                        navigation.Initialize (objectSpace, name, null != navigation.ObjectReference ? navigation.ObjectReference : obj, parent.TreeProviderName, parent);
                        ObjectKey objectKey = ObjectHandlerManager.Instance.GetObjectKeyFromObject (objectSpace, navigation.ObjectReference);
                        NavigatorNodePool.Instance.Add (parent.TreeProviderName, objectSpace, objectKey, navigation);
                        childNodeArray.Add (navigation);
                        }
                     }
                  }
               else // no name
                  {
                  // that was a folder node
                  navigation.Initialize (objectSpace, "", null, parent.TreeProviderName, parent);
                  System.Collections.IEnumerable children = navigation.GetChildren (childrenType);

                  if (children != null)
                     {
                     // Indices count from 0 per unnamed node. For example, children x and y become
                     // positions 0 and 1 under parent.
                     uint childIndex = 0;
                     foreach (var child in children)
                        {
                        NavObject childnavigation = ObjectHandlerManager.Instance.GetNavObject (parent.TreeProviderName, objectSpace, child, parent, childIndex);
                        childNodeArray.Add (childnavigation);
                        ++childIndex;
                        }
                     }

                  // Non-graphic children are appended after the indexed children and are already
                  // NavObjects, so they are added unchanged.
                  IList<NavObject> nonGraphicChildren = navigation.GetNonGraphicChildren (childrenType);
                  if (nonGraphicChildren != null)
                     {
                     foreach (NavObject child in nonGraphicChildren)
                        childNodeArray.Add (child);
                     }
                  }
               }
            }
         }
      }
   }
