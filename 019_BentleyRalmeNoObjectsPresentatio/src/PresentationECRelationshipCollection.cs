/*
 * Keeps the relationship instances of one presentation instance (the owner) in separate per-kind
 * lists, and builds them on demand from the NavObject behind that owner. CheckSelectCriteria reads
 * the owner's select clause and sets one load flag per kind. Initialize checks that the NavObject
 * and its object-space key are still live, then runs once and calls the Load method for each
 * enabled kind. The query, enumeration, Add, Contains, Clear and Remove calls choose a list by
 * relationship class and direction, and most queries call Initialize first, so the lists fill
 * lazily. When the owner's select clause changes after initialization, the kinds that are newly
 * switched on are loaded into the existing lists.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Persistence;
using Bentley.RalmeNo;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.ECSchemaXML;
using Bentley.ECObjects;

namespace Bentley.RalmeNo.Objects.Presentation
   {
   //*****************************************************************************************************
   //! @ingroup Objects
   //! @brief      This collection creates and caches IECRelationshipInstance on the fly from the underlying NavObject.
   //*****************************************************************************************************
   public class PresentationECRelationshipCollection : IECRelationshipInstanceCollection
      {
      /// <summary>
      /// Shared by every instance of the collection. It is created on the first read of the Logger
      /// property and named after this class's full type name.
      /// </summary>
      private static Logger s_logger = null;
      internal static Logger Logger
         {
         get
            {
            // Lazy creation: the first caller builds the logger, and later callers reuse the same
            // one.
            if (null == s_logger)
               s_logger = new Logger (typeof (PresentationECRelationshipCollection).ToString());
            return s_logger;
            }
         }

      /// <summary>
      /// One load flag per relationship kind. All start true, and CheckSelectCriteria overwrites
      /// them from the owner's select clause. A flag that goes false does not empty its list; it
      /// only hides that list from GetAllocatedRelationshipInstances and the parameterless
      /// GetRelatedInstances.
      /// </summary>
      private bool m_loadAnyToNavObjectForward = true;
      private bool m_loadNavObjectToPresentationForward = true;
      private bool m_loadSelectionToNavObjectForward = true;
      private bool m_loadAnyToNavObjectBackward = true;
      private bool m_loadecGridRelationships = true;
      private bool m_loadNavObjectToItemTypesForward = true;
      /// <summary>
      /// Forward links from the owner to its explorer children. Relationships of class
      /// AnyNodeToNavObject and of class NavObjectToNavObject share this list.
      /// </summary>
      private PresentationECRelationshipCollection.RelInstanceList m_anyToNavObjectForward
        = new PresentationECRelationshipCollection.RelInstanceList();

      /// <summary>
      /// Forward SelectionNodeToNavObject links from the owner to its selection children.
      /// </summary>
      private PresentationECRelationshipCollection.RelInstanceList m_selectionToNavObjectForward
                = new PresentationECRelationshipCollection.RelInstanceList();
      /// <summary>
      /// Backward links whose target is the owner. The source is either the NavObject's parent
      /// instance or one of the DgnEC instances of the underlying element.
      /// </summary>
      private PresentationECRelationshipCollection.RelInstanceList m_anyToNavObjectBackward
        = new PresentationECRelationshipCollection.RelInstanceList();
      /// <summary>
      /// Forward PresentationRelationship links from the owner to the instances returned by
      /// NavObject.GetPropertyList.
      /// </summary>
      private PresentationECRelationshipCollection.RelInstanceList m_navObjectToPresentationForward
        = new PresentationECRelationshipCollection.RelInstanceList();
      /// <summary>
      /// Forward NavObjectToItemTypes links. LoadNavObjectToItemTypesForward clears and rebuilds
      /// this list on every load.
      /// </summary>
      private PresentationECRelationshipCollection.RelInstanceList m_navObjectToItemTypesForward
        = new PresentationECRelationshipCollection.RelInstanceList();
      /// <summary>
      /// Relationships whose class name starts with "ECGRID_REL__". No Load method fills this list;
      /// only Add puts entries into it.
      /// </summary>
      PresentationECRelationshipCollection.RelInstanceList m_ecGridRelationships
        = new RelInstanceList();
      /// <summary>
      /// Set by the constructor, which throws when the cast fails, so the owner is non-null in
      /// every other member.
      /// </summary>
      PresentationLightweightInstanceBase m_owner;
      /// <summary>
      /// Becomes true only after Initialize has run its loads once, and nothing resets it
      /// afterwards. OwnerOnSelectClauseChange acts only while it is true.
      /// </summary>
      bool m_initialized = false;
      /// <summary>
      /// When true, nothing is ever loaded from the NavObject. The lists then hold only what
      /// callers pass to Add.
      /// </summary>
      bool m_noRelated;

      //! Constructor
      public PresentationECRelationshipCollection (LightweightInstance owner, bool noRelated)
         {
         // An owner that is not a PresentationLightweightInstanceBase, or a null owner, gives null
         // here and throws on the next line.
         m_owner = owner as PresentationLightweightInstanceBase;
         m_noRelated = noRelated;
         if (null == m_owner)
            throw new ArgumentOutOfRangeException ("owner");

         // Subscribing here is what lets a later change to the owner's select clause load the
         // kinds that the new clause adds.
         m_owner.OnSelectClauseChange += new EventHandler (OwnerOnSelectClauseChange);
         }

      /// <summary>
      /// Before initialization this handler does nothing, because Initialize reads the current
      /// clause itself when it first runs. The early returns skip loading when the NavObject's
      /// object space is missing or disposed, or when its object is deleted or marked for deletion.
      /// </summary>
      private void OwnerOnSelectClauseChange (object sender, EventArgs e)
         {
         if (m_noRelated)
            return;
         if (m_initialized)
            {
            NavObject data = m_owner.InstanceData as NavObject;
            if (null == data || null == data.ObjectSpace || data.ObjectSpace.IsDisposed)
               return;
            // A reference that is a System.Type has no object key, so the deletion check is
            // skipped for it.
            if (null != data.ObjectReference &&
                    !(data.ObjectReference is System.Type))
               {
               ObjectKey key = ObjectHandlerManager.Instance.GetObjectKeyFromObject (data.ObjectSpace, data.ObjectReference);

               // Only object-space keys can be checked with IsObjectDeleted. Other keys go
               // straight on to loading.
               if (key.IsObjectSpaceKey)
                  {
                  if (data.ObjectSpace.IsObjectDeleted (key) || data.ObjectSpace.IsMarkForDeletion (data.ObjectReference))
                     return;
                  }
               }
            // Takes a snapshot of the flags before CheckSelectCriteria recomputes them, so that
            // only false-to-true changes trigger a load. Example: if the first clause asked only
            // for PresentationRelationship and the new clause also asks for AnyNodeToNavObject
            // forward, then m_loadAnyToNavObjectForward goes from false to true and
            // LoadAnyToNavObjectForward runs. The presentation list, already loaded, is left as it
            // is.
            bool originLoadAnyToNavObjectForward = m_loadAnyToNavObjectForward;
            bool originLoadNavObjectToPresentationForward = m_loadNavObjectToPresentationForward;
            bool originLoadSelectionToNavObjectForward = m_loadSelectionToNavObjectForward;
            bool originLoadAnyToNavObjectBackward = m_loadAnyToNavObjectBackward;
            CheckSelectCriteria();
            if (data != null)
               {
               if (m_loadAnyToNavObjectForward && !originLoadAnyToNavObjectForward)
                  LoadAnyToNavObjectForward (data);
               if (m_loadAnyToNavObjectBackward && !originLoadAnyToNavObjectBackward)
                  LoadAnyToNavObjectBackward (data);
               if (m_loadNavObjectToPresentationForward && !originLoadNavObjectToPresentationForward)
                  LoadNavObjectToPresentationForward (data);
               if (m_loadSelectionToNavObjectForward && !originLoadSelectionToNavObjectForward)
                  LoadSelectionToNavObjectForward (data);
               // Item types do not use a snapshot. Their load clears the list first, so running it
               // on every change that keeps the flag on rebuilds the list instead of adding more
               // entries to it.
               if (m_loadNavObjectToItemTypesForward)
                  LoadNavObjectToItemTypesForward (data);
               }
            }
         }

      //! Checks select criteria
      void CheckSelectCriteria ()
         {
         Logger.Log ("START CheckSelectCriteria");
         Logger.Indent();
         // With no related instances requested, five of the flags are switched off. The grid flag
         // is not part of that assignment and keeps its previous value.
         if (m_noRelated)
            {
            m_loadAnyToNavObjectForward = m_loadNavObjectToPresentationForward = m_loadSelectionToNavObjectForward = m_loadAnyToNavObjectBackward = m_loadNavObjectToItemTypesForward = false;
            Logger.Log (">> No Related <<");
            Logger.Unindent();
            return;
            }

         // With no select clause, or one with no related-instance criteria, everything is loaded.
         // The grid flag is set back to true here as well.
         m_loadAnyToNavObjectForward = m_loadNavObjectToPresentationForward = m_loadSelectionToNavObjectForward = m_loadAnyToNavObjectBackward = m_loadecGridRelationships = m_loadNavObjectToItemTypesForward = true;

         // Once the clause names any related-instance criteria, the method switches to opt-in
         // mode. Every flag is cleared, and each criterion then turns its own kind back on.
         if (null != m_owner && null != m_owner.SelectClause && m_owner.SelectClause.SelectedRelatedInstances.Count > 0)
            {
            m_loadAnyToNavObjectForward = m_loadNavObjectToPresentationForward = m_loadSelectionToNavObjectForward = m_loadAnyToNavObjectBackward = m_loadecGridRelationships = m_loadNavObjectToItemTypesForward = false;
            foreach (RelatedInstanceSelectCriteria relSelCriteria in m_owner.SelectClause.SelectedRelatedInstances)
               {
               // Relationship classes are compared by reference against the class objects held by
               // ObjectHandlerManager.Instance.
               if (relSelCriteria.RelatedClassSpecifier.RelationshipClass == ObjectHandlerManager.Instance.PresentationRelationship)
                  {
                  Logger.Log ("PresentationRelationship");
                  m_loadNavObjectToPresentationForward = true;
                  }
               if (relSelCriteria.RelatedClassSpecifier.RelationshipClass == ObjectHandlerManager.Instance.SelectionNodeToNavObject)
                  {
                  Logger.Log ("SelectionNodeToNavObject");
                  m_loadSelectionToNavObjectForward = true;
                  }
               if (relSelCriteria.RelatedClassSpecifier.RelationshipClass == ObjectHandlerManager.Instance.AnyNodeToNavObject)
                  {
                  if (relSelCriteria.RelatedClassSpecifier.RelatedDirection == RelatedInstanceDirection.Forward)
                     {
                     Logger.Log ("AnyNodeToNavObject Forward");
                     m_loadAnyToNavObjectForward = true;
                     }
                  else
                     {
                     Logger.Log ("AnyNodeToNavObject Backward");
                     m_loadAnyToNavObjectBackward = true;
                     }
                  }
               // NavObjectToNavObject criteria set the same two flags as AnyNodeToNavObject,
               // because both classes share the forward and backward lists. The log text names
               // AnyNodeToNavObject in either case.
               if (relSelCriteria.RelatedClassSpecifier.RelationshipClass == ObjectHandlerManager.Instance.NavObjectToNavObject)
                  {
                  if (relSelCriteria.RelatedClassSpecifier.RelatedDirection == RelatedInstanceDirection.Forward)
                     {
                     Logger.Log ("AnyNodeToNavObject Forward");
                     m_loadAnyToNavObjectForward = true;
                     }
                  else
                     {
                     Logger.Log ("AnyNodeToNavObject Backward");
                     m_loadAnyToNavObjectBackward = true;
                     }
                  }
               // Item types are enabled only for a forward criterion. A backward
               // NavObjectToItemTypes criterion enables nothing.
               if (relSelCriteria.RelatedClassSpecifier.RelationshipClass == ObjectHandlerManager.Instance.NavObjectToItemTypes
                   && relSelCriteria.RelatedClassSpecifier.RelatedDirection == RelatedInstanceDirection.Forward)
                  {
                  Logger.Log ("NavObjectToItemTypes Forward");
                  m_loadNavObjectToItemTypesForward = true;
                  }
               // Grid relationships are matched by class-name prefix in either direction. Example:
               // a clause whose only criterion is SelectionNodeToNavObject leaves just
               // m_loadSelectionToNavObjectForward true, so the grid list is hidden.
               if (relSelCriteria.RelatedClassSpecifier.RelationshipClass.Name.StartsWith ("ECGRID_REL__"))
                  m_loadecGridRelationships = true;
               }
            }
         else
            Logger.Log ("NO Criteria");
         Logger.Unindent();
         Logger.Log ("END CheckSelectCriteria");
         }

      //! Load relationship instances forward
      void LoadAnyToNavObjectForward (NavObject navObject)
         {
         // A null children list loads nothing, and neither does an empty one.
         IList<NavObject> childrenList = navObject.GetAllChildren (ChildrenType.Explorer);
         if (null != childrenList)
            {
            foreach (NavObject child in childrenList)
               {
               // Every explorer child is linked with the NavObjectToNavObject class, with the
               // owner as source and the child's ECInstance as target. Add can also put
               // AnyNodeToNavObject instances into this list.
               IECRelationshipInstance rel = (IECRelationshipInstance)ObjectHandlerManager.Instance.NavObjectToNavObject.CreateInstance();

               rel.Source = m_owner;

               rel.Target = child.ECInstance;
               // RelInstanceList drops a relationship whose class, target and source ids match an
               // existing entry, so loading the same children again adds nothing.
               m_anyToNavObjectForward.Add (rel);
               }
            }
         }

      //! Load relationship instances backward
      void LoadAnyToNavObjectBackward (NavObject navObject)
         {
         // The parent is the preferred source, unless its class name ends with "Presentation". In
         // that case, or when there is no parent instance, the method falls back to the DgnEC
         // instances of the element behind the NavObject.
         if (null != navObject.Parent && null != navObject.Parent.ECInstance && !navObject.Parent.ECInstance.ClassDefinition.Name.EndsWith ("Presentation"))
            {
            IECRelationshipInstance rel = (IECRelationshipInstance)ObjectHandlerManager.Instance.AnyNodeToNavObject.CreateInstance();
            rel.Source = navObject.Parent.ECInstance;
            rel.Target = m_owner;
            m_anyToNavObjectBackward.Add (rel);
            }
         else if (null != navObject.ObjectReference && !(navObject.ObjectReference is System.Type))
            {
            // The element is read from the NavObject's own instance, which this code expects to be
            // a PresentationLightweightInstanceBase.
            Element elem = (navObject.ECInstance as PresentationLightweightInstanceBase).Element;
            // DisablePresentationProperties stays set only while GetElementProperties is
            // enumerated. The finally block clears it even if the query or an Add throws.
            ObjectHandlerManager.Instance.DisablePresentationProperties = true;
            try
               {
               // Custom and primary instances are requested. Null results are skipped, and so are
               // instances from schemas whose names start with "Civil". Each remaining instance
               // becomes a backward link to the owner.
               foreach (IDgnECInstance dgnElemInst in DgnECManager.Manager.GetElementProperties (elem, ECQueryProcessFlags.Custom | ECQueryProcessFlags.Primary))
                  if (null != dgnElemInst && !dgnElemInst.ClassDefinition.Schema.Name.StartsWith ("Civil"))
                     {
                     IECRelationshipInstance rel = (IECRelationshipInstance)ObjectHandlerManager.Instance.AnyNodeToNavObject.CreateInstance();
                     rel.Source = dgnElemInst;
                     rel.Target = m_owner;
                     m_anyToNavObjectBackward.Add (rel);
                     }
               }
            finally
               {
               ObjectHandlerManager.Instance.DisablePresentationProperties = false;
               }
            }
         }

      //! Load relationship instances forward
      void LoadNavObjectToItemTypesForward (NavObject navObject)
         {
         // Clearing first makes each call rebuild the item-type links from the current
         // GetFriendlyItemTypes result. The callers depend on this, because they reload item types
         // repeatedly.
         m_navObjectToItemTypesForward.Clear();

         foreach (IECInstance inst in navObject.GetFriendlyItemTypes())
            {
            IECRelationshipInstance rel = (IECRelationshipInstance)ObjectHandlerManager.Instance.NavObjectToItemTypes.CreateInstance();
            rel.Source = m_owner;
            rel.Target = inst;
            m_navObjectToItemTypesForward.Add (rel);
            }
         }

      //! Load relationship instances forward
      void LoadSelectionToNavObjectForward (NavObject navObject)
         {
         // Selection children become SelectionNodeToNavObject links, kept in the selection list
         // that the queries and Contains search for that class.
         IList<NavObject> selection = navObject.GetAllChildren (ChildrenType.Selection);
         // A null selection list loads nothing.
         if (null != selection)
            {
            foreach (NavObject child in selection)
               {
               IECRelationshipInstance rel = (IECRelationshipInstance)ObjectHandlerManager.Instance.SelectionNodeToNavObject.CreateInstance();

               rel.Source = m_owner;

               rel.Target = child.ECInstance;
               m_selectionToNavObjectForward.Add (rel);
               }
            }
         }

      //! Load relationship instances forward
      void LoadNavObjectToPresentationForward (NavObject navObject)
         {
         // Each property instance returned for the NavObject becomes a forward
         // PresentationRelationship link from the owner.
         List<IECInstance> propList = navObject.GetPropertyList();
         foreach (IECInstance prop in propList)
            {
            IECRelationshipInstance rel = (IECRelationshipInstance)ObjectHandlerManager.Instance.PresentationRelationship.CreateInstance();
            rel.Source = m_owner;
            // Only properties with an InstanceId are linked. The list key is built from the
            // target's InstanceId, so a relationship to a property without one is created but then
            // dropped.
            if (!string.IsNullOrEmpty (prop.InstanceId))
               {
               rel.Target = prop;
               m_navObjectToPresentationForward.Add (rel);
               }
            }
         }

      //! Initialize relationship
      void Initialize()
         {
         // Does the one-time lazy load. It is called at the start of every filtered query, by
         // GetAllocatedRelationshipInstances, and through ManagedVoidCallBack in the parameterless
         // GetRelatedInstances.
         Logger.Log ("START Initialize");
         Logger.Indent();
         // No-related collections return before m_initialized is set. Every later query comes back
         // here and returns again.
         if (m_noRelated)
            {
            Logger.Log (">>> No Related <<<");
            Logger.Unindent();
            return;
            }

         NavObject navObject = m_owner.InstanceData as NavObject;
         // The null-conditional check covers both a missing NavObject and a NavObject without an
         // object space. m_initialized stays false, so a later query tries again.
         if (null == navObject?.ObjectSpace || navObject.ObjectSpace.IsDisposed)
            {
            Logger.Log (">>> NavObject not valid. <<<");
            Logger.Unindent();
            return;

            }


         // The same deletion test as in OwnerOnSelectClauseChange. A deleted or doomed object
         // leaves the collection uninitialized, without loading anything from it.
         if (null != navObject.ObjectReference && !(navObject.ObjectReference is System.Type))
            {
            ObjectKey key = ObjectHandlerManager.Instance.GetObjectKeyFromObject (navObject.ObjectSpace, navObject.ObjectReference);

            if (key.IsObjectSpaceKey)
               {
               if (navObject.ObjectSpace.IsObjectDeleted (key) || navObject.ObjectSpace.IsMarkForDeletion (navObject.ObjectReference))
                  {
                  Logger.Log (">>> NavObject.ObjectReference not valid. <<<");
                  Logger.Unindent();
                  return;
                  }
               }
            }
         // The loads run only on the first successful pass. Later calls only repeat the validity
         // checks above.
         if (!m_initialized)
            {
            // Computes the flags from the owner's current select clause so that only the requested
            // kinds are loaded.
            CheckSelectCriteria();
            if (navObject != null)
               {
               if (m_loadAnyToNavObjectForward)
                  LoadAnyToNavObjectForward (navObject);
               if (m_loadAnyToNavObjectBackward)
                  LoadAnyToNavObjectBackward (navObject);
               if (m_loadSelectionToNavObjectForward)
                  LoadSelectionToNavObjectForward (navObject);
               if (m_loadNavObjectToPresentationForward)
                  LoadNavObjectToPresentationForward (navObject);
               if (m_loadNavObjectToItemTypesForward)
                  LoadNavObjectToItemTypesForward (navObject);
               }
            // Set only after all enabled loads have finished. If a load throws, the flag stays
            // false, and the next call loads again; duplicate entries from the earlier partial
            // load are dropped by RelInstanceList.
            m_initialized = true;
            }
         Logger.Unindent();
         Logger.Log ("END Initialize");
         }

      /// <summary>
      /// Lets other code see whether the one-time load has already happened.
      /// </summary>
      internal bool IsInitialized ()
         {
         return m_initialized;
         }

      #region IECRelationshipInstanceCollection Members

      //! Add relationship instance
      public void Add (IECRelationshipInstance relationshipInstance)
         {
         // Picks the list by comparing the relationship's class with the ObjectHandlerManager
         // class objects. For the two NavObject classes, the direction is inferred from whether
         // the source is the owner instance (a reference comparison). A class that matches none of
         // the branches is not stored, but RelationshipAdded is still raised for it.
         LogECRelationshipInstance ("ADD IN THE TARGET LIST", relationshipInstance);
         if (ObjectHandlerManager.Instance.AnyNodeToNavObject == relationshipInstance.ClassDefinition || ObjectHandlerManager.Instance.NavObjectToNavObject == relationshipInstance.ClassDefinition)
            if (relationshipInstance.Source == m_owner)
               m_anyToNavObjectForward.Add (relationshipInstance);
            else
               m_anyToNavObjectBackward.Add (relationshipInstance);
         else if (ObjectHandlerManager.Instance.PresentationRelationship == relationshipInstance.ClassDefinition)
            {
            m_navObjectToPresentationForward.Add (relationshipInstance);
            }
         else if (ObjectHandlerManager.Instance.SelectionNodeToNavObject == relationshipInstance.ClassDefinition)
            m_selectionToNavObjectForward.Add (relationshipInstance);
         else if (relationshipInstance.ClassDefinition.Name.StartsWith ("ECGRID_REL__"))
            m_ecGridRelationships.Add (relationshipInstance);
         else if (ObjectHandlerManager.Instance.NavObjectToItemTypes == relationshipInstance.ClassDefinition)
            m_navObjectToItemTypesForward.Add (relationshipInstance);
         // The event is also raised when RelInstanceList dropped the relationship as a duplicate.
         if (null != RelationshipAdded)
            RelationshipAdded (this, new ECRelationshipInstanceEventArgs (relationshipInstance));
         }

      //! Add relationship instance
      public void Add (IECRelationshipClass relClass, RelatedInstanceDirection direction, IECInstance relatedInstance, string relationshipInstanceID)
         {
         // Logs the related instance's InstanceId, so relatedInstance is read before anything else
         // is done.
         Logger.Log ("Add Class:{0}, Direction: {1}, Instance {2}", relClass.Name, direction, relatedInstance.InstanceId);
         // Direction decides which end is the owner. Forward makes the owner the source and the
         // related instance the target; backward makes it the other way round.
         IECRelationshipInstance relationshipInstance = (IECRelationshipInstance)relClass.CreateInstance();
         if (RelatedInstanceDirection.Forward == direction)
            {
            relationshipInstance.Source = m_owner;
            relationshipInstance.Target = relatedInstance;
            }
         else
            {
            relationshipInstance.Source = relatedInstance;
            relationshipInstance.Target = m_owner;
            }
         // The relationship's own InstanceId is stored but plays no part in the list key, which
         // uses only the class name and the two ends' ids.
         relationshipInstance.InstanceId = relationshipInstanceID;

         // Routing and the RelationshipAdded event both go through the single-argument Add.
         Add (relationshipInstance);

         }

      //! Clear relationship list
      public void Clear (IECRelationshipClass relClass, RelatedInstanceDirection direction, IECClass toClass)
         {
         // Empties whole lists; toClass is not used. The presentation and selection lists are
         // cleared only for the forward direction, the item-type list for either direction, and
         // the grid list never.
         Logger.Log ("Clear(3) Class:{0}, Direction: {1}", relClass.Name, direction);
         if (ObjectHandlerManager.Instance.AnyNodeToNavObject == relClass || ObjectHandlerManager.Instance.NavObjectToNavObject == relClass)
            {
            if (RelatedInstanceDirection.Forward == direction)
               m_anyToNavObjectForward.Clear();
            else
               m_anyToNavObjectBackward.Clear();
            }
         else if (ObjectHandlerManager.Instance.PresentationRelationship == relClass && RelatedInstanceDirection.Forward == direction)
            m_navObjectToPresentationForward.Clear();
         else if (ObjectHandlerManager.Instance.SelectionNodeToNavObject == relClass && RelatedInstanceDirection.Forward == direction)
            m_selectionToNavObjectForward.Clear();
         else if (ObjectHandlerManager.Instance.NavObjectToItemTypes == relClass)
            m_navObjectToItemTypesForward.Clear();
         }

      //! Clear relationship list
      public void Clear (IECRelationshipClass relClass)
         {
         // Clears every list for the class. For the two NavObject classes that means both the
         // forward and the backward list.
         Logger.Log ("Clear(1) Class:{0}", relClass.Name);
         if (ObjectHandlerManager.Instance.AnyNodeToNavObject == relClass || ObjectHandlerManager.Instance.NavObjectToNavObject == relClass)
            {
            m_anyToNavObjectForward.Clear();
            m_anyToNavObjectBackward.Clear();
            }
         else if (ObjectHandlerManager.Instance.PresentationRelationship == relClass)
            m_navObjectToPresentationForward.Clear();
         else if (ObjectHandlerManager.Instance.SelectionNodeToNavObject == relClass)
            m_selectionToNavObjectForward.Clear();
         else if (ObjectHandlerManager.Instance.NavObjectToItemTypes == relClass)
            m_navObjectToItemTypesForward.Clear();
         }

      //! Clone
      public IECRelationshipInstanceCollection Clone (IECInstance owner)
         {
         throw new NotImplementedException();
         }

      //! Check if relationship instances contains the specified instance
      public bool Contains (IECRelationshipInstance relationshipInstance)
         {
         // Uses the same routing as Add. Membership is decided by the key of class name, target id
         // and source id, so a different object with the same class and end ids also counts as
         // contained.
         if (ObjectHandlerManager.Instance.AnyNodeToNavObject == relationshipInstance.ClassDefinition || ObjectHandlerManager.Instance.NavObjectToNavObject == relationshipInstance.ClassDefinition)
            {
            if (relationshipInstance.Source == m_owner)
               return m_anyToNavObjectForward.Contains (relationshipInstance);
            else
               return m_anyToNavObjectBackward.Contains (relationshipInstance);
            }
         else if (ObjectHandlerManager.Instance.PresentationRelationship == relationshipInstance.ClassDefinition)
            {
            return m_navObjectToPresentationForward.Contains (relationshipInstance);
            }
         else if (ObjectHandlerManager.Instance.SelectionNodeToNavObject == relationshipInstance.ClassDefinition)
            return m_selectionToNavObjectForward.Contains (relationshipInstance);
         else if (relationshipInstance.ClassDefinition.Name.StartsWith ("ECGRID_REL__"))
            return m_ecGridRelationships.Contains (relationshipInstance);
         // Item-type relationships are checked last. Any other class gives false.
         return ObjectHandlerManager.Instance.NavObjectToItemTypes == relationshipInstance.ClassDefinition &&
               m_navObjectToItemTypesForward.Contains (relationshipInstance);
         }

      //! Check if relationship instances contains the specified instance
      public bool Contains (IECRelationshipClass relClass, RelatedInstanceDirection direction, IECInstance relatedInstance, string relationshipInstanceID)
         {
         // Builds a temporary relationship only so that the single-argument Contains can compute
         // its key. The supplied relationshipInstanceID does not affect the result.
         IECRelationshipInstance relationshipInstance = (IECRelationshipInstance)relClass.CreateInstance();
         if (direction == RelatedInstanceDirection.Forward)
            {
            relationshipInstance.Source = m_owner;
            relationshipInstance.Target = relatedInstance;
            }
         else
            {
            relationshipInstance.Source = relatedInstance;
            relationshipInstance.Target = m_owner;
            }
         relationshipInstance.InstanceId = relationshipInstanceID;

         return Contains (relationshipInstance);
         }

      //! Count of instances
      public int Count
         {
         get
            {
            // Sums the lists for the five NavObject-backed kinds. Count does not call Initialize,
            // so before the first query it counts only what was added through Add. Flags are
            // ignored here, so hidden lists are still counted.
            return (m_anyToNavObjectForward.Count + m_navObjectToPresentationForward.Count + m_anyToNavObjectBackward.Count + m_selectionToNavObjectForward.Count + m_navObjectToItemTypesForward.Count);
            }
         }

      //! Query
      public IEnumerable<IECRelationshipInstance> GetAllocatedRelationshipInstances ()
         {
         // Runs lazily as an iterator: nothing, including the loading, happens until enumeration
         // begins. Flags are recomputed from the current clause first, so each enumeration shows
         // only the currently requested kinds. Output order is forward, selection, presentation,
         // backward, grid, item types.
         Logger.Log ("START GetAllocatedRelationshipInstances");
         Logger.Indent();
         CheckSelectCriteria();
         Initialize();
         if (m_loadAnyToNavObjectForward)
            {
            foreach (IECRelationshipInstance rel in m_anyToNavObjectForward)
               {
               LogReturnECRelationshipInstance (rel);
               yield return rel;
               }
            }
         if (m_loadSelectionToNavObjectForward)
            {
            foreach (IECRelationshipInstance rel in m_selectionToNavObjectForward)
               {
               LogReturnECRelationshipInstance (rel);
               yield return rel;
               }
            }
         if (m_loadNavObjectToPresentationForward)
            {
            foreach (IECRelationshipInstance rel in m_navObjectToPresentationForward)
               {
               LogReturnECRelationshipInstance (rel);
               yield return rel;
               }
            }
         if (m_loadAnyToNavObjectBackward)
            {
            foreach (IECRelationshipInstance rel in m_anyToNavObjectBackward)
               {
               LogReturnECRelationshipInstance (rel);
               yield return rel;
               }
            }
         if (m_loadecGridRelationships)
            {
            foreach (IECRelationshipInstance rel in m_ecGridRelationships)
               {
               LogReturnECRelationshipInstance (rel);
               yield return rel;
               }
            }
         if (m_loadNavObjectToItemTypesForward)
            {
            foreach (IECRelationshipInstance rel in m_navObjectToItemTypesForward)
               {
               LogReturnECRelationshipInstance (rel);
               yield return rel;
               }
            }
         Logger.Unindent();
         Logger.Log ("END GetAllocatedRelationshipInstances");
         }

      //! Query
      public IEnumerable<IECInstance> GetRelatedInstances (IECRelationshipClass relClass, RelatedInstanceDirection direction, IECClass toClass)
         {
         // Returns the far end of each stored relationship of the given class and direction whose
         // class Is toClass: the target for forward, the source for backward. Flags are not
         // checked here, and an unmatched class or direction yields nothing. The finally block
         // still runs when a caller stops enumerating early.
         Logger.Log ("START GetRelatedInstances Class [{0}], Direction [{1}], toClass [{2}]", relClass.Name, direction, toClass.Name);
         Logger.Indent();
         try
            {
            Initialize();
            // NavObjectToNavObject and AnyNodeToNavObject queries read the same two lists, so
            // either class returns links created under the other.
            if (ObjectHandlerManager.Instance.AnyNodeToNavObject == relClass || ObjectHandlerManager.Instance.NavObjectToNavObject == relClass)
               {
               if (RelatedInstanceDirection.Forward == direction)
                  {
                  foreach (IECRelationshipInstance rel in m_anyToNavObjectForward)
                     if (rel.Target.ClassDefinition.Is (toClass))
                        {
                        LogECInstance (rel.Target);
                        yield return rel.Target;
                        }
                  }
               else
                  {
                  foreach (IECRelationshipInstance rel in m_anyToNavObjectBackward)
                     if (rel.Source.ClassDefinition.Is (toClass))
                        {
                        LogECInstance (rel.Source);
                        yield return rel.Source;
                        }
                  }
               }
            else if (ObjectHandlerManager.Instance.PresentationRelationship == relClass && RelatedInstanceDirection.Forward == direction)
               {
               foreach (IECRelationshipInstance rel in m_navObjectToPresentationForward)
                  {
                  if (rel.Target.ClassDefinition.Is (toClass))
                     {
                     LogECInstance (rel.Target);
                     yield return rel.Target;
                     }
                  }
               }
            else if (ObjectHandlerManager.Instance.SelectionNodeToNavObject == relClass && RelatedInstanceDirection.Forward == direction)
               {
               foreach (IECRelationshipInstance rel in m_selectionToNavObjectForward)
                  {
                  if (rel.Target.ClassDefinition.Is (toClass))
                     {
                     LogECInstance (rel.Target);
                     yield return rel.Target;
                     }
                  }
               }
            else if (relClass.Name.StartsWith ("ECGRID_REL__") && RelatedInstanceDirection.Forward == direction)
               {
               foreach (IECRelationshipInstance rel in m_ecGridRelationships)
                  {
                  if (rel.Target.ClassDefinition.Is (toClass))
                     {
                     LogECInstance (rel.Target);
                     yield return rel.Target;
                     }
                  }
               }
            else if (ObjectHandlerManager.Instance.NavObjectToItemTypes == relClass)
               {
               foreach (IECRelationshipInstance rel in m_navObjectToItemTypesForward)
                  {
                  if (rel.Target.ClassDefinition.Is (toClass))
                     {
                     LogECInstance (rel.Target);
                     yield return rel.Target;
                     }
                  }
               }
            }
         finally
            {
            Logger.Unindent();
            Logger.Log ("END GetRelatedInstances");
            }
         }

      /// <summary>
      /// Writes one line with the instance's class name and InstanceId.
      /// </summary>
      private static void LogECInstance (IECInstance inst)
         {
         Logger.Log ("Return: ECClass [{0}] == InstanceId[{1}]", inst.ClassDefinition.Name, inst.InstanceId);
         }

      /// <summary>
      /// Logs the relationship class, then its source and target one indent deeper.
      /// </summary>
      private static void LogECRelationshipInstance (string message, IECRelationshipInstance inst)
         {
         Logger.Log (message + ": [{0}]", inst.ClassDefinition.Name);
         Logger.Indent();
         LogECInstance (inst.Source);
         LogECInstance (inst.Target);
         Logger.Unindent();
         }

      private static void LogReturnECRelationshipInstance (IECRelationshipInstance inst)
         {
         }

      //! Query
      public IEnumerable<IECInstance> GetRelatedInstances ()
         {
         // Initialize is run through ObjectHandlerManager.Instance.ManagedVoidCallBack instead of
         // being called directly, with the remaining arguments passed as written. The flags are
         // not recomputed here; the values left by the last CheckSelectCriteria decide which lists
         // are included. Output order is forward targets, presentation targets, backward sources,
         // selection targets, item-type targets.
         Logger.Log ("START GetRelatedInstances()");
         Logger.Indent();
         try
            {
            ObjectHandlerManager.Instance.ManagedVoidCallBack (new VoidDelegate (Initialize), false, "", "GetRelatedInstances", "F:\\agent\\_work\\1\\bbsrc\\CivilPlatform\\cif\\src\\managed\\objects\\presentation\\PresentationECRelationshipCollection.cs", 1080);
            if (m_loadAnyToNavObjectForward)
               {
               foreach (IECRelationshipInstance rel in m_anyToNavObjectForward)
                  {
                  LogECInstance (rel.Target);
                  yield return rel.Target;
                  }
               }
            if (m_loadNavObjectToPresentationForward)
               {
               foreach (IECRelationshipInstance rel in m_navObjectToPresentationForward)
                  {
                  LogECInstance (rel.Target);
                  yield return rel.Target;
                  }
               }
            if (m_loadAnyToNavObjectBackward)
               {
               foreach (IECRelationshipInstance rel in m_anyToNavObjectBackward)
                  {
                  LogECInstance (rel.Source);
                  yield return rel.Source;
                  }
               }
            if (m_loadSelectionToNavObjectForward)
               {
               foreach (IECRelationshipInstance rel in m_selectionToNavObjectForward)
                  {
                  LogECInstance (rel.Target);
                  yield return rel.Target;
                  }
               }

            if (m_loadNavObjectToItemTypesForward)
               {
               foreach (IECRelationshipInstance rel in m_navObjectToItemTypesForward)
                  {
                  LogECInstance (rel.Target);
                  yield return rel.Target;
                  }
               }
            }
         finally
            {
            Logger.Unindent();
            Logger.Log ("END GetRelatedInstances");
            }
         }

      //! Query
      public IEnumerable<IECRelationshipInstance> GetRelationshipInstances (IECRelationshipClass relClass, RelatedInstanceDirection direction, IECInstance toInstance)
         {
         // Matches the far end by InstanceId string equality, not by object reference, so a copy
         // of the related instance finds the stored relationship.
         Logger.Log ("GetRelationshipInstances Class [{0}], Direction [{1}], ToInstance [{2}]", relClass.Name, direction, toInstance.ClassDefinition.Name);
         Logger.Indent();
         try
            {
            Initialize();
            if (ObjectHandlerManager.Instance.AnyNodeToNavObject == relClass || ObjectHandlerManager.Instance.NavObjectToNavObject == relClass)
               {
               if (RelatedInstanceDirection.Forward == direction)
                  {
                  foreach (IECRelationshipInstance rel in m_anyToNavObjectForward)
                     if (rel.Target.InstanceId == toInstance.InstanceId)
                        {
                        LogReturnECRelationshipInstance (rel);
                        yield return rel;
                        }
                  }
               else
                  {
                  foreach (IECRelationshipInstance rel in m_anyToNavObjectBackward)
                     if (rel.Source.InstanceId == toInstance.InstanceId)
                        {
                        LogReturnECRelationshipInstance (rel);
                        yield return rel;
                        }
                  }
               }
            else if (ObjectHandlerManager.Instance.PresentationRelationship == relClass && RelatedInstanceDirection.Forward == direction)
               {
               foreach (IECRelationshipInstance rel in m_navObjectToPresentationForward)
                  {
                  if (rel.Target.InstanceId == toInstance.InstanceId)
                     {
                     LogReturnECRelationshipInstance (rel);
                     yield return rel;
                     }
                  }
               }
            else if (ObjectHandlerManager.Instance.SelectionNodeToNavObject == relClass && RelatedInstanceDirection.Forward == direction)
               {
               foreach (IECRelationshipInstance rel in m_selectionToNavObjectForward)
                  {
                  if (rel.Target.InstanceId == toInstance.InstanceId)
                     {
                     LogReturnECRelationshipInstance (rel);
                     yield return rel;
                     }
                  }
               }
            else if (ObjectHandlerManager.Instance.NavObjectToItemTypes == relClass)
               {
               foreach (IECRelationshipInstance rel in m_navObjectToItemTypesForward)
                  {
                  if (rel.Target.InstanceId == toInstance.InstanceId)
                     {
                     LogReturnECRelationshipInstance (rel);
                     yield return rel;
                     }
                  }
               }
            }
         finally
            {
            Logger.Unindent();
            Logger.Log ("END GetRelationshipInstances");
            }
         }

      //! Query
      public IEnumerable<IECRelationshipInstance> GetRelationshipInstances (IECRelationshipClass relClass, RelatedInstanceDirection direction, IECClass toClass)
         {
         // Same routing as the instance overload, but it matches the far end's class against
         // toClass with Is, so instances of derived classes match as well.
         Logger.Log ("GetRelationshipInstances Class [{0}], Direction [{1}], ToClass [{2}]", relClass.Name, direction, toClass.Name);
         Logger.Indent();
         try
            {
            Initialize();
            if (ObjectHandlerManager.Instance.AnyNodeToNavObject == relClass || ObjectHandlerManager.Instance.NavObjectToNavObject == relClass)
               {
               if (RelatedInstanceDirection.Forward == direction)
                  {
                  foreach (IECRelationshipInstance rel in m_anyToNavObjectForward)
                     if (rel.Target.ClassDefinition.Is (toClass))
                        {
                        LogReturnECRelationshipInstance (rel);
                        yield return rel;
                        }
                  }
               else
                  {
                  foreach (IECRelationshipInstance rel in m_anyToNavObjectBackward)
                     if (rel.Source.ClassDefinition.Is (toClass))
                        {
                        LogReturnECRelationshipInstance (rel);
                        yield return rel;
                        }
                  }
               }
            else if (ObjectHandlerManager.Instance.PresentationRelationship == relClass && RelatedInstanceDirection.Forward == direction)
               {
               foreach (IECRelationshipInstance rel in m_navObjectToPresentationForward)
                  {
                  if (rel.Target.ClassDefinition.Is (toClass))
                     {
                     LogReturnECRelationshipInstance (rel);
                     yield return rel;
                     }
                  }
               }
            else if (ObjectHandlerManager.Instance.SelectionNodeToNavObject == relClass && RelatedInstanceDirection.Forward == direction)
               {
               foreach (IECRelationshipInstance rel in m_selectionToNavObjectForward)
                  {
                  if (rel.Target.ClassDefinition.Is (toClass))
                     {
                     LogReturnECRelationshipInstance (rel);
                     yield return rel;
                     }
                  }
               }
            else if (ObjectHandlerManager.Instance.NavObjectToItemTypes == relClass)
               {
               foreach (IECRelationshipInstance rel in m_navObjectToItemTypesForward)
                  {
                  if (rel.Target.ClassDefinition.Is (toClass))
                     {
                     LogReturnECRelationshipInstance (rel);
                     yield return rel;
                     }
                  }
               }
            }
         finally
            {
            Logger.Unindent();
            Logger.Log ("END GetRelationshipInstances");
            }
         }

      //! Owner
      public IECInstance Owner
         {
         // Returns the instance passed to the constructor, typed as IECInstance.
         get { return m_owner; }
         }

      //! On relationship addded event
      public event ECRelationshipInstanceEventHandler RelationshipAdded;

      //! On relationship delayed instantiated event
      public event ECRelationshipInstanceEventHandler RelationshipDelayInstantiated
         {
         // The accessors discard handlers, so subscribing has no effect and the event is never
         // raised.
         add { }
         remove { }
         }

      //! On relationship instance removed event
      public event ECRelationshipInstanceEventHandler RelationshipRemoved;

      //! Remove realtionship instance from a list
      public void Remove (IECRelationshipClass relClass, RelatedInstanceDirection direction, IECInstance relatedInstance, string relationshipInstanceID)
         {
         // Removes at most one relationship: the first whose far end has the related instance's
         // InstanceId. The relationship id argument is not used, and unlike Remove(item) this
         // overload does not raise RelationshipRemoved.
         IECRelationshipInstance relInst = null;
         if (ObjectHandlerManager.Instance.AnyNodeToNavObject == relClass || ObjectHandlerManager.Instance.NavObjectToNavObject == relClass)
            {
            if (RelatedInstanceDirection.Forward == direction)
               {
               foreach (IECRelationshipInstance rel in m_anyToNavObjectForward)
                  {
                  if (rel.Target.InstanceId == relatedInstance.InstanceId)
                     {
                     relInst = rel;
                     break;
                     }
                  }
               // The search loop has stopped by now; removal goes through the list key of the
               // stored relationship that was found.
               if (null != relInst)
                  {
                  m_anyToNavObjectForward.Remove (relInst);
                  return;
                  }
               }
            else
               {
               foreach (IECRelationshipInstance rel in m_anyToNavObjectBackward)
                  {
                  if (rel.Source.InstanceId == relatedInstance.InstanceId)
                     {
                     relInst = rel;
                     break;
                     }
                  }
               if (null != relInst)
                  {
                  m_anyToNavObjectBackward.Remove (relInst);
                  return;
                  }
               }
            }
         else if (ObjectHandlerManager.Instance.PresentationRelationship == relClass && RelatedInstanceDirection.Forward == direction)
            {
            foreach (IECRelationshipInstance rel in m_navObjectToPresentationForward)
               {
               if (rel.Target.InstanceId == relatedInstance.InstanceId)
                  {
                  relInst = rel;
                  break;
                  }
               }
            if (null != relInst)
               {
               m_navObjectToPresentationForward.Remove (relInst);
               return;
               }
            }
         else if (ObjectHandlerManager.Instance.SelectionNodeToNavObject == relClass && RelatedInstanceDirection.Forward == direction)
            {
            foreach (IECRelationshipInstance rel in m_selectionToNavObjectForward)
               {
               if (rel.Target.InstanceId == relatedInstance.InstanceId)
                  {
                  relInst = rel;
                  break;
                  }
               }
            if (null != relInst)
               {
               m_selectionToNavObjectForward.Remove (relInst);
               return;
               }
            }
         else if (ObjectHandlerManager.Instance.NavObjectToItemTypes == relClass)
            {
            foreach (IECRelationshipInstance rel in m_navObjectToItemTypesForward)
               {
               if (rel.Target.InstanceId == relatedInstance.InstanceId)
                  {
                  relInst = rel;
                  break;
                  }
               }
            if (null != relInst)
               {
               m_navObjectToItemTypesForward.Remove (relInst);
               }
            }
         }

      #endregion

      #region ICollection<IECRelationshipInstance> Members

      //! Clear
      public void Clear ()
         {
         // Empties the five NavObject-backed lists. m_initialized keeps its value, so Initialize
         // does not refill them on later queries, and the grid list is kept.
         Logger.Log ("Clear");
         m_anyToNavObjectForward.Clear();
         m_anyToNavObjectBackward.Clear();
         m_navObjectToPresentationForward.Clear();
         m_selectionToNavObjectForward.Clear();
         m_navObjectToItemTypesForward.Clear();
         }

      //! Copy To
      public void CopyTo (IECRelationshipInstance[] array, int arrayIndex)
         {
         throw new NotImplementedException();
         }

      //! Readonly
      public bool IsReadOnly
         {
         // The collection accepts Add, Remove and Clear.
         get { return false; }
         }

      //! Remove
      public bool Remove (IECRelationshipInstance item)
         {
         // Tries the lists in a fixed order and stops at the first removal. Lookup is by key, so
         // an item with the same class and end ids removes the stored entry. The event carries the
         // passed item, not the stored one.
         if (m_anyToNavObjectBackward.Remove (item))
            {
            if (null != RelationshipRemoved)
               RelationshipRemoved (this, new ECRelationshipInstanceEventArgs (item));
            return true;
            }
         if (m_anyToNavObjectForward.Remove (item))
            {
            if (null != RelationshipRemoved)
               RelationshipRemoved (this, new ECRelationshipInstanceEventArgs (item));
            return true;
            }

         if (m_navObjectToPresentationForward.Remove (item))
            {
            if (null != RelationshipRemoved)
               RelationshipRemoved (this, new ECRelationshipInstanceEventArgs (item));
            return true;
            }
         if (m_selectionToNavObjectForward.Remove (item))
            {
            if (null != RelationshipRemoved)
               RelationshipRemoved (this, new ECRelationshipInstanceEventArgs (item));
            return true;
            }

         if (m_navObjectToItemTypesForward.Remove (item))
            {
            if (null != RelationshipRemoved)
               RelationshipRemoved (this, new ECRelationshipInstanceEventArgs (item));
            return true;
            }
         // Reached when the key is in none of the five lists.
         return false;
         }

      #endregion

      #region IEnumerable<IECRelationshipInstance> Members

      //! Get enumerator
      public IEnumerator<IECRelationshipInstance> GetEnumerator ()
         {
         // Each new enumerator re-reads the select criteria and runs Initialize, through the lazy
         // iterator.
         Logger.Log ("GetEnumerator ()");
         return GetAllocatedRelationshipInstances().GetEnumerator();
         }

      #endregion

      #region IEnumerable Members

      //! Get enumerator
      IEnumerator IEnumerable.GetEnumerator ()
         {
         // The non-generic path gives the same sequence as the generic enumerator.
         Logger.Log ("GetEnumerator ()");
         return GetAllocatedRelationshipInstances().GetEnumerator();
         }

      #endregion

      #region ICollection Members

      //! Copy to
      public void CopyTo (Array array, int index)
         {
         throw new NotImplementedException();
         }

      //! Excecution synchronized
      public bool IsSynchronized
         {
         get { throw new NotImplementedException(); }
         }

      //! Sync root
      public object SyncRoot
         {
         get { throw new NotImplementedException(); }
         }

      #endregion




      // NNOTE: IECRelationshipCollection should be IEnumerable<IECRelationship>
      // not IEnumerable<IECInstance>
      private class RelInstanceList : IEnumerable<IECRelationshipInstance>
         {
         /// <summary>
         /// Keyed by GetRelationshipIdentifier, so each class-and-ends combination appears at most
         /// once.
         /// </summary>
         private Dictionary<string, IECRelationshipInstance> m_innerList = new Dictionary<string, IECRelationshipInstance>();

         /// <summary>
         /// Example: class NavObjectToNavObject with target id "T1" and source id "S1" gives
         /// "NavObjectToNavObject@T1@S1". The relationship's own InstanceId is not part of the key.
         /// </summary>
         private string GetRelationshipIdentifier (IECRelationshipInstance inst)
            {
            return inst.ClassDefinition.Name + "@" + inst.Target.InstanceId + "@" + inst.Source.InstanceId;
            }
         public bool Contains (IECRelationshipInstance inst)
            {
            return m_innerList.ContainsKey (GetRelationshipIdentifier (inst));
            }
         /// <summary>
         /// The first relationship stored for a key is kept, and later ones with the same key are
         /// ignored without error.
         /// </summary>
         public void Add (IECRelationshipInstance inst)
            {
            LogECRelationshipInstance ("ADD ======> ", inst);
            if (Contains (inst))
               return;
            m_innerList.Add (GetRelationshipIdentifier (inst), inst);
            }

         /// <summary>
         /// Returns false when no entry has the item's key.
         /// </summary>
         public bool Remove (IECRelationshipInstance inst)
            {
            LogECRelationshipInstance ("REMOVE ======> ", inst);
            return m_innerList.Remove (GetRelationshipIdentifier (inst));
            }

         public void Clear ()
            {
            m_innerList.Clear();
            }

         public int Count
            {
            get { return m_innerList.Count; }
            }

         #region IEnumerable Members

         /// <summary>
         /// Yields the dictionary's values, whose order the Dictionary type does not specify.
         /// </summary>
         IEnumerator<IECRelationshipInstance> IEnumerable<IECRelationshipInstance>.GetEnumerator ()
            {
            return m_innerList.Values.GetEnumerator();
            }

         IEnumerator IEnumerable.GetEnumerator ()
            {
            return m_innerList.Values.GetEnumerator();
            }

         #endregion
         }

      /// <summary>
      /// Wraps the relationship for the RelationshipAdded and RelationshipRemoved events.
      /// </summary>
      private class ECRelationshipInstanceEventArgs : IECRelationshipInstanceEventArgs
         {
         IECRelationshipInstance m_instance;
         public ECRelationshipInstanceEventArgs (IECRelationshipInstance instance)
            {
            m_instance = instance;
            }
         public IECRelationshipInstance Instance
            {
            get { return m_instance; }
            }
         }
      }
   }
