using System.Collections;
using System.Collections.Generic;
using System;

using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    ///  Encapsulates geometric entity and geometric subcomponent sets.
    /// </summary>
    /// <remarks> 
    /// Represents the geometric part of a design component.
    /// A GeometricComponent can be persisted independently as a diagram.
    /// </remarks>
    public abstract class GeometricComponent : Bentley.RalmeNo.Model.Component
    {

        private IObjectHolder m_pointEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_linearEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_surfaceEntityNameSetHolder = new ObjectHolder();
        /// <summary>
        /// This holds every sub-component, named or not. GeometricComponentNameSet holds only the
        /// named ones.
        /// </summary>
        private System.Collections.IList m_nestedComponentsList;
        private IObjectHolder m_geometricComponentNameSetHolder = new ObjectHolder();
        private IObjectHolder m_nestingComponentHolder = new ObjectHolder();
        private IObjectHolder m_geometricSpaceHolder = new ObjectHolder();

        /// <summary>
        /// The solid and featurized holders may hold nothing for components read from older file
        /// formats. Their getters then return null.
        /// </summary>
        private IObjectHolder m_solidEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_featurizedEntityNameSetHolder = new ObjectHolder();


        internal IList NestedComponentsList
        {
            get { return m_nestedComponentsList; }
            set { m_nestedComponentsList = value; }
        }
        internal IObjectHolder NestingComponentHolder
        {
            get { return m_nestingComponentHolder; }
            set { m_nestingComponentHolder = value; }
        }
        internal IObjectHolder GeometricSpaceHolder
        {
            get { return m_geometricSpaceHolder; }
            set { m_geometricSpaceHolder = value; }
        }
        internal IObjectHolder PointEntityNameSetHolder
        {
            get { return m_pointEntityNameSetHolder; }
            set { m_pointEntityNameSetHolder = value; }
        }
        internal IObjectHolder LinearEntityNameSetHolder
        {
            get { return m_linearEntityNameSetHolder; }
            set { m_linearEntityNameSetHolder = value; }
        }
        internal IObjectHolder SurfaceEntityNameSetHolder
        {
            get { return m_surfaceEntityNameSetHolder; }
            set { m_surfaceEntityNameSetHolder = value; }
        }
        internal IObjectHolder GeometricComponentNameSetHolder
        {
            get { return m_geometricComponentNameSetHolder; }
            set { m_geometricComponentNameSetHolder = value; }
        }
        internal IObjectHolder SolidEntityNameSetHolder
        {
            get { return m_solidEntityNameSetHolder; }
            set { m_solidEntityNameSetHolder = value; }
        }
        internal IObjectHolder FeaturizedEntityNameSetHolder
        {
            get { return m_featurizedEntityNameSetHolder; }
            set { m_featurizedEntityNameSetHolder = value; }
        }
        /// <summary>
        /// A logger for diagnostic messages.
        /// </summary>
        protected class Logger
        {
            public static Bentley.Logging.ILogger Log
            {
                get
                {
                    // One logger is shared by all instances and created with the class.
                    return s_logger;
                }
            }

            /// <summary>
            /// A logger for diagnostics.
            /// </summary>
            private static Bentley.Logging.ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Geometry.Model.GeometricComponent");
        }

        protected internal GeometricComponent(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
            // Every constructor chains here, so the nested list always exists after construction.
            m_nestedComponentsList = new System.Collections.ArrayList();
        }

        protected internal GeometricComponent(GeometricSpace geomSpace, bool assignNewSyncId)
            : this(geomSpace, assignNewSyncId, true)
        {
        }

        protected internal GeometricComponent(GeometricSpace geomSpace, bool assignNewSyncId, bool createNameSets)
            : this(assignNewSyncId)
        {
            // All six name sets are created fresh only on this path. A component built with the
            // bool-only constructor has none until its holders are filled.
            m_geometricSpaceHolder.ObjectReference = geomSpace;
            m_pointEntityNameSetHolder.ObjectReference = PointEntityNameSet.Create();
            m_linearEntityNameSetHolder.ObjectReference = LinearEntityNameSet.Create();
            m_surfaceEntityNameSetHolder.ObjectReference = SurfaceEntityNameSet.Create();
            m_geometricComponentNameSetHolder.ObjectReference = GeometricComponentNameSet.Create();
            m_solidEntityNameSetHolder.ObjectReference = SolidEntityNameSet.Create();
            m_featurizedEntityNameSetHolder.ObjectReference = FeaturizedEntityNameSet.Create();
        }

        internal virtual IRule InternalCreatingRule
        {
            get
            {
                // This is the affecting rule of type IRule. Subclasses may override this property
                // to report a different creating rule.
                return base.GetAffectingRule<IRule>();
            }
        }

        /// <summary> 
        /// Gets the rule that is responsible for existence of a GeometricElement or LinearEntity. 
        /// </summary>
        public IRule CreatingRule
        {
            get
            {
                return InternalCreatingRule;
            }
        }

        /// <summary>
        ///   Gets the geometric component that contains this one.
        /// </summary>
        /// <remarks>
        /// Gets a GeometricComponent or null if the current instance is a top-level one.
        /// </remarks>
        public GeometricComponent NestingComponent
        {
            get { return NestingComponentHolder.ObjectReference as GeometricComponent; }
        }

        /// <summary>
        ///  Gets the qualified name of the component.
        /// </summary>
        /// <remarks>
        ///  The qualified name consists of name of the parent components (if any) separated by
        ///	 the dot character, followed by the name of this component.
        /// </remarks>
        public string QualifiedName
        {
            get
            {
                // A component "Edge" nested in "Left", which is nested in "Road", gives
                // "Road.Left.Edge". A null Name gives null even when nested. A top-level parent
                // with a null Name gives ".Edge", because C# concatenates null as empty.
                if (NestingComponent != null && this.Name != null)
                {
                    return NestingComponent.QualifiedName + "." + this.Name;
                }
                else
                {

                    return this.Name;
                }
            }
        }

        /// <summary>
        ///  Gets an enumerator for the sub-components (if any) that are nested inside the current instance.
        /// </summary>
        public IEnumerable<GeometricComponent> NestedComponents
        {
            get
            {
                // A null list yields nothing and does not throw.
                if (m_nestedComponentsList == null)
                {
                    yield break;
                }
                foreach (GeometricComponent comp in m_nestedComponentsList)
                {
                    yield return comp;
                }
            }
        }

        /// <summary>
        /// Gets the GeometricSpace to which this component belongs.
        /// </summary>
        /// <remarks>
        /// This will be a non-null value if this component or one of its parent components 
        /// (if it is nested) have ever been added to a GeometricSpace (by using the method 
        /// GeometricSpace.AddNestedComponent).
        /// </remarks>
        public GeometricSpace GeometricSpace
        {
            get { return m_geometricSpaceHolder.ObjectReference as GeometricSpace; }
        }
        /// <summary>
        /// Gets the civil cell that is the top level parent if this 
        /// component is embedded.
        /// </summary>
        /// <remarks>
        /// This will be a non-null value if this component is embedded in a
        /// <see cref="CivilCell"/>, directly or through its nesting components.
        /// </remarks>
        public CivilCell EmbeddingCivilCell
        {
            get
            {
                // This walks up the nesting chain to the nearest CivilCell ancestor and returns
                // null when the chain ends without one.
                if(IsEmbeddedInComponent && NestingComponent != null)
                {
                    CivilCell civilCell = NestingComponent as CivilCell;
                    if(civilCell != null)
                    {
                        return civilCell;
                    }
                    else
                    {
                        return NestingComponent.EmbeddingCivilCell;
                    }
                }
                
                return null;
            }
        }

        #region Nested Components

        /// <summary>
        /// Adds a sub-component to the component.
        /// </summary>
        /// <param name="subComponent"></param>
        /// <remarks>
        /// Pre-condition: subcomponent.Name != null
        /// </remarks>
        protected void AddNestedComponent(GeometricComponent subComponent)
        {
            // An unnamed sub-component goes only into the list. It shows in NestedComponents and
            // GetEmbeddedElements but not in GetNestedComponents or name lookups, and
            // RemoveNestedComponent cannot remove it.
            if (subComponent.IsNamed)
                GeometricComponentNameSet.Add(subComponent.Name, subComponent);
            m_nestedComponentsList.Add(subComponent);
        }

        /// <summary>
        /// Adds a sub-component to the component.
        /// </summary>
        /// <param name="subComponent"></param>
        /// <param name="name"></param>
        /// <returns>Returns true if the sub-component was added successfully. Returns false otherwise.</returns>
        /// <remarks>
        ///  Pre-condition: !GeometricComponentNameSet.ExistName(name)
        /// </remarks>
        protected bool AddNestedComponent(GeometricComponent subComponent, string name)
        {
            // On a duplicate name nothing is added, not even to the list, and the caller gets
            // false.
            if (GeometricComponentNameSet.ExistName(name)) // duplicate name.
                return false;

            GeometricComponentNameSet.Add(name, subComponent);
            m_nestedComponentsList.Add(subComponent);
            return true;
        }
        /// <summary>
        /// Removes a sub-component from the component.
        /// </summary>
        /// <param name="name"></param>
        /// <returns>Returns false if the sub-component to be removed was not found, otherwise returns true.</returns>
        protected bool RemoveNestedComponent(string name)
        {
            // The lookup is by name. On success the sub-component leaves both the name set and the
            // list.
            GeometricComponent subComponent = GeometricComponentNameSet.Get(name);
            if (subComponent == null)
                return false;

            GeometricComponentNameSet.Remove(name);
            m_nestedComponentsList.Remove(subComponent);
            return true;
        }

        /// <summary>
        /// Gets the collection of named sub-components.
        /// </summary>
        /// <remarks>
        /// This method returns the set of nested components.
        /// </remarks>
        protected IEnumerable<GeometricComponent> GetNestedComponents()
        {
            // This yields from the name set, so only named sub-components appear.
            foreach (GeometricComponent comp in GeometricComponentNameSet)
            {
                yield return comp;
            }
        }

        /// <summary>
        /// Gets the next available name, based on specified prefix and suffix.
        /// </summary>
        /// <param name="prefix"></param>
        /// <param name="suffix"></param>
        /// <returns></returns>
        protected string GetNextAvailableComponentName(string prefix, string suffix)
        {
            return GeometricComponentNameSet.GetNextAvailableName(prefix, suffix);
        }

        #endregion

        #region Elements

        /// <summary>
        /// Adds a new geometric element to the component and associates it with the 
        /// specified link type.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="linkType"></param>
        /// <returns>A QualifiedReferenceEmbedding relation object that qualifies the 
        /// relation between this component and the newly added element.</returns>
        protected QualifiedRelationEmbedding AddEmbeddedElement(GeometricEntity element, string linkType)
        {

            return AddEmbedding(element, linkType);
        }

        /// <summary>
        /// Adds a new linear element to the component with the specified name and link type.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="element"></param>
        /// <returns></returns>
        protected QualifiedRelationEmbedding AddLinearEmbeddedElement(string name, LinearEntity element, string linkType)
        {
            LinearEntityNameSet.Add(name, element);
            return AddEmbedding(element, linkType);
        }

        /// <summary>
        /// Removes a linear element from the linear entity name set and the embedded entity list.
        /// </summary>
        /// <param name="element">The element</param>
        /// <param name="keyName">The key name for the element in the linear entity name set</param>
        /// <returns>True for successfully removing element; otherwise false.</returns>
        protected bool RemoveLinearEmbeddedElement(LinearEntity element, string keyName)
        {
            bool ret = true;  
            // A null or empty keyName does nothing and returns true. A null element removes only
            // the name and returns true. Otherwise the result is that of RemoveEmbedded.
            if(! string.IsNullOrEmpty(keyName))
            {
                if(LinearEntityNameSet != null)
                {
                    LinearEntityNameSet.Remove(keyName);
                }
                if(element != null)
                {
                   ret = RemoveEmbedded(element);
                }
            }
            return ret;
        }

        protected QualifiedRelationEmbedding AddSurfaceEmbeddedElement(string name, SurfaceEntity element, string linkType)
        {
            SurfaceEntityNameSet.Add(name, element);
            return AddEmbedding(element, linkType);
        }

        /// <summary>
        /// Adds a CifGeometricEntityTypeNames.SolidEntity element to the component solid entity name set. 
        /// </summary>
        protected QualifiedRelationEmbedding AddSolidEmbeddedElement(string name, SolidEntity element, string linkType)
        {
            // This passes no existing relation to the fuller overload.
            return AddSolidEmbeddedElement(null, name, element, linkType);
        }

        /// <summary>
        /// Adds a CifGeometricEntityTypeNames.SolidEntity element to the component solid entity name set. 
        /// </summary>
        protected QualifiedRelationEmbedding AddSolidEmbeddedElement(QualifiedRelationEmbedding qRelEmb, string name, SolidEntity element, string linkType)
        {
            if (!m_solidEntityNameSetHolder.IsReferenceDefined)
            {
                // For back-compat: previous file formats do not have solid entity name sets
                m_solidEntityNameSetHolder.ObjectReference = SolidEntityNameSet.Create();
            }
            // The entity is named in the set before it is embedded.
            SolidEntityNameSet.Add(name, element);
            return AddEmbedding(qRelEmb, element, linkType);
        }

        /// <summary>
        /// Removes a SolidEntity element from the component solid entity name set. 
        /// </summary>
        protected bool RemoveSolidEmbeddedElement(SolidEntity element, string keyName)
        {
            bool ret = true;
            // The same rules apply as for linear elements: an empty key is a no-op returning true,
            // and a null element removes only the name.
            if (!string.IsNullOrEmpty(keyName))
            {
                if (SolidEntityNameSet != null)
                {
                    SolidEntityNameSet.Remove(keyName);
                }
                if (element != null)
                {
                    ret = RemoveEmbedded(element);
                }
            }
            return ret;
        }
  
        /// <summary>
        /// Adds a new featurized entity to the component and associates it with the 
        /// specified name and link type.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="element"></param>
        /// <param name="linkType"></param>
        /// <returns>A QualifiedReferenceEmbedding relation object that qualifies the 
        /// relation between this component and the newly added element.</returns>
        protected QualifiedRelationEmbedding AddFeaturizedEmbeddedElement(string name, FeaturizedEntity element, string linkType)
        {
            return AddFeaturizedEmbeddedElement(null, name, element, linkType);
        }

        /// <summary>
        /// Adds a new featurized entity to the component and associates it with the 
        /// specified name and link type.
        /// </summary>
        /// <param name="qRelEmb"></param>
        /// <param name="name"></param>
        /// <param name="element"></param>
        /// <param name="linkType"></param>
        /// <returns>A QualifiedReferenceEmbedding relation object that qualifies the 
        /// relation between this component and the newly added element.</returns>
        protected QualifiedRelationEmbedding AddFeaturizedEmbeddedElement(QualifiedRelationEmbedding qRelEmb, string name, FeaturizedEntity element, string linkType)
        {
            if (!m_featurizedEntityNameSetHolder.IsReferenceDefined)
            {
                // For back-compat: previous file formats do not have featurized entity name sets
                m_featurizedEntityNameSetHolder.ObjectReference = new FeaturizedEntityNameSet();
            }
            FeaturizedEntityNameSet.Add(name, element);
            return AddEmbedding(qRelEmb, element, linkType);
        }

        /// <summary>
        /// Removes a featurized entity from the feature entity name set. 
        /// </summary>
        protected bool RemoveFeaturizedEmbeddedElement(FeaturizedEntity element, string keyName)
        {
            bool ret = true;
            // The same rules apply: an empty key is a no-op returning true, and a null element
            // removes only the name.
            if (!string.IsNullOrEmpty(keyName))
            {
                if (FeaturizedEntityNameSet != null)
                {
                    FeaturizedEntityNameSet.Remove(keyName);
                }
                if (element != null)
                {
                    ret = RemoveEmbedded(element);
                }
            }
            return ret;
        }

        public string GetNextAvailableLinearEntityName(string prefix, string suffix)
        {
            return LinearEntityNameSet.GetNextAvailableName(prefix, suffix);
        }

        public string GetNextAvailableSurfaceEntityName(string prefix, string suffix)
        {
            return SurfaceEntityNameSet.GetNextAvailableName(prefix, suffix);
        }

        /// <summary>
        ///  Get the next available name for a SolidEntity. 
        /// </summary>
        public string GetNextAvailableSolidEntityName(string prefix, string suffix)
        {
            // Creating the set here means asking for a name changes a component read from an older
            // file.
            if (!m_solidEntityNameSetHolder.IsReferenceDefined)
            {
                // For back-compat: previous file formats do not have solid entity name sets
                m_solidEntityNameSetHolder.ObjectReference = SolidEntityNameSet.Create();
            }
            return SolidEntityNameSet.GetNextAvailableName(prefix, suffix);
        }

        public string GetNextAvailableFeaturizedEntityName(string prefix, string suffix)
        {
            // Asking for a name can create the featurized set as a side effect.
            if (!m_featurizedEntityNameSetHolder.IsReferenceDefined)
            {
                // For back-compat: previous file formats do not have featurized entity name sets
                m_featurizedEntityNameSetHolder.ObjectReference = new FeaturizedEntityNameSet();
            }
            return FeaturizedEntityNameSet.GetNextAvailableName(prefix, suffix);
        }

        #endregion


        /// <summary>
        /// Returns an enumerator of embedded geometric elements.
        /// </summary>
        protected IEnumerable<GeometricEntity> GetEmbeddedElements()
        {
            foreach (QualifiedRelation rel in GetRelations())
            {
                if (rel is QualifiedRelationEmbedding)
                {
                    // Referenced entities that are not GeometricEntity come through as null.
                    // Elements of nested components follow, depth first.
                    yield return rel.ReferencedEntity as GeometricEntity;
                }
            }
            // Check nested components
            foreach (GeometricComponent comp in m_nestedComponentsList)
            {
                foreach (GeometricEntity elem in comp.GetEmbeddedElements())
                {
                    yield return elem;
                }
            }

        }

        /// <summary>
        /// Adds an entity that is currently being "held" by this component for creation
        /// and persistence but is not part of the final design. This is usually a temporary
        /// element that is used to control or affect the geometry of the final design, 
        /// such as a hand-held line.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="linkType"></param>
        protected void AddHeldElement(GeometricEntity element, string linkType)
        {
            AddHolding(element, linkType);
        }

        /// <summary>
        /// Adds a reference to an external geometric element using an untyped link type.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="linkType"></param>
        protected void AddReferencedElement(GeometricEntity element, string linkType)
        {
            AddReferencing(element, linkType);
        }

        protected void RemoveReferencedElement(GeometricEntity element, string linkType)
        {
            RemoveReferencing(element, linkType);
        }

        internal virtual IEnumerable<NamedEntity> GetNamedGeometricEntities(GeometricEntitySelectionCriteria selectionCriteria)
        {
            // Each requested type is matched to one family by its base class, and a type outside
            // the five families yields nothing. An entity matching two requested types, such as
            // LinearEntity and one of its subclasses, is yielded once per type.
            foreach(Type type in selectionCriteria.GetTypes())
            {
                if (type == typeof(SurfaceEntity) || type.IsSubclassOf(typeof(SurfaceEntity)))
                {
                    foreach (SurfaceEntity surface in SurfaceEntityNameSet)
                    {
                        if (surface != null)
                        {
                            Type surfaceType = surface.GetType();
                            if (surfaceType == type || surfaceType.IsSubclassOf(type))
                            {
                                // Construction geometry is returned only when
                                // AllowConstructionObjects is set. Components and featurized
                                // entities are never filtered by GeometryClass.
                                if(surface.GeometryClass == Bentley.RalmeNo.GeometryModel.GeometryClass.Normal || selectionCriteria.AllowConstructionObjects )
                                {
                                    yield return surface;
                                }
                            }
                        }
                    }
                }
                else if (type == typeof(LinearEntity) || type.IsSubclassOf(typeof(LinearEntity)))
                {
                    foreach (LinearEntity linearEntity in LinearEntityNameSet)
                    {
                        if (linearEntity != null)
                        {
                            Type linearEntityType = linearEntity.GetType();
                            if (linearEntityType == type || linearEntityType.IsSubclassOf(type))
                            {
                                if (linearEntity.GeometryClass == Bentley.RalmeNo.GeometryModel.GeometryClass.Normal || selectionCriteria.AllowConstructionObjects)
                                {
                                    yield return linearEntity;
                                }
                            }
                        }
                    }
                }
                else if(type == typeof(GeometricComponent) || type.IsSubclassOf(typeof(GeometricComponent)))
                {
                    foreach (GeometricComponent comp in GeometricComponentNameSet)
                    {
                        if (comp != null)
                        {
                            Type componentType = comp.GetType();
                            if (componentType == type || componentType.IsSubclassOf(type))
                            {
                                yield return comp;
                            }
                        }                     
                    }
                }
                else if (type == typeof(SolidEntity) || type.IsSubclassOf(typeof(SolidEntity)))
                {
                    // Solid and featurized sets may be null on components from older files, so
                    // they are guarded. The surface, linear and component sets are not.
                    if (SolidEntityNameSet != null)
                    {
                        foreach (SolidEntity solid in SolidEntityNameSet)
                        {
                            if (solid != null)
                            {
                                Type solidEntityType = solid.GetType();
                                if (solidEntityType == type || solidEntityType.IsSubclassOf(type))
                                {
                                    if (solid.GeometryClass == Bentley.RalmeNo.GeometryModel.GeometryClass.Normal || selectionCriteria.AllowConstructionObjects)
                                    {
                                        yield return solid;
                                    }
                                }
                            }
                        }
                    }
                }
                else if (type == typeof (FeaturizedEntity) || type.IsSubclassOf(typeof (FeaturizedEntity)))
                {
                    if (FeaturizedEntityNameSet != null)
                    {
                        foreach (FeaturizedEntity entity in FeaturizedEntityNameSet)
                        {
                            if (entity != null)
                            {
                                var entityType = entity.GetType();
                                if (entityType == type || entityType.IsSubclassOf(type))
                                {
                                    yield return entity;
                                }
                            }
                        }
                    }
                }
            }
            
            // Nested results come after all of this component's own results. The same criteria are
            // passed down, so nesting of any depth is searched, and an excluded component's whole
            // subtree is skipped.
            if (selectionCriteria.EntitiesNestedInComponentsCriteria == EntitiesNestedInComponentsCriteria.Include)
            {
                foreach (GeometricComponent nestedComponent in GeometricComponentNameSet)
                {
                    if (nestedComponent != null && !selectionCriteria.ComponentsToExclude.Contains(nestedComponent))
                    {
                        foreach (NamedEntity namedEntity in nestedComponent.GetNamedGeometricEntities(selectionCriteria))
                        {
                            yield return namedEntity;
                        }
                    }
                }
            }            
        }

        /// <summary>
        /// This does nothing here. Subclasses override it to switch their own references.
        /// </summary>
        protected override void SwitchReferences(EnhancedRule.SwitchReferenceDelegate switchReferencesDelegate)
        {
        }

        internal void SwitchReferencesInternal(EnhancedRule.SwitchReferenceDelegate switchReferencesDelegate)
        {
            // This lets internal code reach the protected override.
            SwitchReferences(switchReferencesDelegate);
        }


        /// <summary>
        /// Pring out an object in debug mode
        /// </summary>
        /// <param name="message"></param>
        /// <param name="obj"></param>
        protected static void LogObject(String message, Object obj)
        {
            // obj must be non-null, because GetType is called on it. Entities are logged by
            // DebugID and other objects by ToString.
            if (obj is Entity)
            {
                Logger.Log.debug(message + ": [{0}] {1} ", ((Entity)obj).DebugID, obj.GetType());
            }
            else
            {
                Logger.Log.debug(message + ": [{0}] {1} ", obj, obj.GetType());
            }
        }

        /// <summary>
        /// Add an object to the result list if it is not null and not already in the list
        /// </summary>
        /// <param name="resultList"></param>
        /// <param name="obj"></param>
        /// <returns></returns>
        protected static bool AddToResultList(IList<Object> resultList, Object obj)
        {
            // Null is never added. Duplicates are found with Contains, a linear scan of the list.
            if (obj != null && !resultList.Contains(obj))
            {
                resultList.Add(obj);
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Adds an element to the result list.
        /// </summary>
        /// <param name="entity"></param>
        /// /// <param name="resultList"></param>
        protected void AddElementToResultList(Entity entity, List<object> resultList)
        {
            // Companion objects are added only when the entity itself is newly added, so passing
            // the same entity twice adds nothing the second time.
            if (AddToResultList(resultList, entity))
            {

                LinearEntity2dInPlan linearEntity2d = entity as LinearEntity2dInPlan;
                if (linearEntity2d != null)
                {
                    // A null LongSectionSpace is ignored by AddToResultList.
                    AddToResultList(resultList, linearEntity2d.LongSectionSpace);
                }

                FeaturizedEntity feaEntity = entity as FeaturizedEntity;
                if( feaEntity != null && feaEntity.ObjectSettingsRuleDirect != null )
                {
                    AddToResultList( resultList, feaEntity.ObjectSettingsRuleDirect );
                }
            }
        }

        /// <summary>
        /// Return a list of geometry object to be copied
        /// </summary>
        /// <returns></returns>
        protected virtual List<object> VirtualGetObjectsToCopy()
        {
            return new List<object>();
        }
        /// <summary>
        /// Return the list of the geometry object to be copied
        /// </summary>
        /// <returns></returns>

        public List<object> GetObjectsToCopy()
        {
            return VirtualGetObjectsToCopy();

        }

        /// <summary>
        /// Gets an implementation of <see cref="IDTMEntityFactory"/>
        /// that will create featurized elements in this component.
        /// </summary>
        /// <param name="name">The name to use for the featurized element.</param>
        /// <param name="featureFactory">If non-null, a feature factory that will be used to persist this featurized element.</param>
        /// <returns></returns>
        public IDTMEntityFactory GetFeaturizedDTMEntityFactory(string name, IFeatureFactory featureFactory)
        {
            return new FeaturizedDTMEntityFactory(this, name, featureFactory);
        }

        /// <summary>
        /// Gets an implementation of <see cref="IExtendedLinearEntity3dFactory"/>
        /// that will create featurized 3d linear-elements in this component.
        /// </summary>
        /// <param name="name">The name to use for the featurized element.</param>
        /// <param name="featureFactory">If non-null, a feature factory that will be used to persist this featurized element.</param>
        /// <returns></returns>
        public IExtendedLinearEntity3dFactory GetFeaturizedLinearEntity3dFactory(string name, IFeatureFactory featureFactory)
        {
            return new FeaturizedLinearEntity3dFactory(this, name, featureFactory);
        }

        /// <summary>
        /// Gets a <see cref="IMeshSurfaceEntityFactory"/>
        /// that will create featurized 3D surface elements in this component.
        /// </summary>
        /// <param name="name">The name to use for the featurized element.</param>
        /// <param name="featureFactory">If non-null, a feature factory that will be used to persist this featurized element.</param>
        /// <returns></returns>
        public IMeshSurfaceEntityFactory GetFeaturizedMeshSurfaceEntityFactory(string name, IFeatureFactory featureFactory)
        {
            return new FeaturizedMeshSurfaceEntityFactory(this, name, featureFactory);
        }

        /// <summary>
        /// Gets a <see cref="ILinearEntity2dFactory"/>
        /// that will create featurized, linear 2d in-plan elements in this component.
        /// </summary>
        /// <param name="name">The name to use for the featurized element.</param>
        /// <param name="featureFactory">If non-null, a feature factory that will be used to persist this featurized element.</param>
        /// <returns></returns>
        public ILinearEntity2dFactory GetFeaturizedLinearEntity2dInPlanFactory(string name, IFeatureFactory featureFactory)
        {
            return new FeaturizedLinearEntity2dFactory(this, name, featureFactory);
        }

        public ILinearEntity2dFactory GetLinearEntity2dInPlanFactory()
        {
            // This requires GeometricSpace to be set. The factory comes from the model's plan
            // space, not from this component.
            return GeometricSpace.GeometricModel.PlanSpace.GetLinearEntity2dInPlanFactory();
        }

        /// <summary>
        /// Private class to implement <see cref="IDTMEntityFactory"/>.
        /// </summary>
        private class FeaturizedDTMEntityFactory : IDTMEntityFactory
        {
            /// <summary>
            /// Each factory is bound to one name. Every entity it creates is added to the
            /// component's set under that name, with the given feature factory.
            /// </summary>
            GeometricComponent m_geometricComponent;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedDTMEntityFactory(GeometricComponent geometricComponent, string name, IFeatureFactory featureFactory)
            {
                m_geometricComponent = geometricComponent;
                m_featureFactory = featureFactory;
                m_name = name;
            }

            public DTMEntity CreateDTMEntity(TerrainModelNET.DTM dtm)
            {
                DTMEntity dtmEntity = DTMEntity.Create(dtm);
                // The component must belong to a GeometricSpace with a model, or this dereference
                // throws NullReferenceException. The entity is already in the name set by then.
                m_geometricComponent.FeaturizedEntityNameSet.Add(m_name, dtmEntity, m_featureFactory);
                dtmEntity.GeometricSpace = m_geometricComponent.GeometricSpace.GeometricModel.ThreeDSpace;
                return dtmEntity;
            }
        }

        /// <summary>
        /// Private class to implement <see cref="IExtendedLinearEntity3dFactory"/>.
        /// </summary>
        private class FeaturizedLinearEntity3dFactory : IExtendedLinearEntity3dFactory
        {
            GeometricComponent m_geometricComponent;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedLinearEntity3dFactory(GeometricComponent geometricComponent, string name, IFeatureFactory featureFactory)
            {
                m_geometricComponent = geometricComponent;
                m_featureFactory = featureFactory;
                m_name = name;
            }

            public LinearEntity3d CreateLinearEntity3d(LinearGeometry.LinearElement element)
            {
                // The defaults require a civil handler and do not take ownership of the geometry.
                return CreateLinearEntity3d(element, true, false);
            }

            public LinearEntity3d CreateLinearEntity3d(LinearGeometry.LinearElement element, bool requiresCivilHandler, bool takeGeometryOwnership)
            {
                LinearEntity3d linearEntity3d = LinearEntity3d.Create(element, takeGeometryOwnership);
                m_geometricComponent.LinearEntityNameSet.Add(m_name, linearEntity3d, m_featureFactory);
                // Set the geometric space to make it one of the primary me of the geometric component
                linearEntity3d.GeometricSpace = m_geometricComponent.GeometricSpace.GeometricModel.ThreeDSpace;
                linearEntity3d.SetRequiresCivilHandler(requiresCivilHandler);
                return linearEntity3d;
            }
        }

        /// <summary>
        /// Private class to implement <see cref="IMeshSurfaceEntityFactory"/>.
        /// </summary>
        private class FeaturizedMeshSurfaceEntityFactory : IMeshSurfaceEntityFactory
        {
            GeometricComponent m_geometricComponent;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedMeshSurfaceEntityFactory(GeometricComponent geometricComponent, string name, IFeatureFactory featureFactory)
            {
                m_geometricComponent = geometricComponent;
                m_featureFactory = featureFactory;
                m_name = name;
            }

            public MeshSurfaceEntity CreateMeshSurfaceEntity(Geometry.MeshElement mesh)
            {
                MeshSurfaceEntity meshSurfaceEntity = MeshSurfaceEntity.Create(mesh);
                m_geometricComponent.SurfaceEntityNameSet.Add(m_name, meshSurfaceEntity, m_featureFactory);
                // Set the geometric space to make it one of the primary 
                meshSurfaceEntity.GeometricSpace = m_geometricComponent.GeometricSpace.GeometricModel.ThreeDSpace;
                return meshSurfaceEntity;
            }

            public MeshSurfaceEntity CreateNamedMeshSurfaceEntity(string name, MeshSurfaceEntity existingSurface)
            {
                throw new Exception("The method or operation is not implemented.");
            }
        }


        /// <summary>
        /// Private class to implement <see cref="ILinearEntity2dFactory"/>.
        /// </summary>
        private class FeaturizedLinearEntity2dFactory : ILinearEntity2dFactory
        {
            GeometricComponent m_geometricComponent;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedLinearEntity2dFactory(GeometricComponent geometricComponent, string name, IFeatureFactory featureFactory)
            {
                m_geometricComponent = geometricComponent;
                m_featureFactory = featureFactory;
                m_name = name;
            }

            public LinearEntity2d CreateLinearEntity2d(LinearGeometry.LinearElement element)
            {
                LinearEntity2dInPlan linearEntity2d = LinearEntity2dInPlan.Create(element);
                // Plan entities go into the same linear set as the 3d ones.
                m_geometricComponent.LinearEntityNameSet.Add(m_name, linearEntity2d, m_featureFactory);
                // Set the geometric space to make it one of the primary me of the geometric component
                linearEntity2d.GeometricSpace = m_geometricComponent.GeometricSpace.GeometricModel.PlanSpace;
                return linearEntity2d;
            }
        }

        protected void SetGeometricEntityReferenceName(GeometricEntity referencedEntity, string name)
        {
            foreach (QualifiedRelation rel in this.GetRelations())
            {
                if (rel.ReferencedEntity == referencedEntity)
                {
                    // Only the first relation to the entity is renamed.
                    rel.SetName(name);
                    return;
                }
            }
        }
        public class FeaturizedEntityReference
        {
            private QualifiedRelation m_relation;

            internal FeaturizedEntityReference(QualifiedRelation relation)
            {
                m_relation = relation;
            }

            public int Index
            {
                get { return m_relation.Index; }
            }

            public string Type
            {
                get { return m_relation.Type; }
            }

            public FeaturizedEntity ReferencedFeaturizedEntity
            {
                // The cast throws InvalidCastException when the referenced entity is not a
                // FeaturizedEntity. Wrapping is lazy, so it fails only on access.
                get { return (FeaturizedEntity)m_relation.ReferencedEntity; }
            }

            public QualifiedRelation Relation
            {
                get { return m_relation; }
            }
        }

        public class GeometricEntityReference : FeaturizedEntityReference
        {
            internal GeometricEntityReference(QualifiedRelation relation) : base(relation) { }

            public GeometricEntity ReferencedGeometricEntity
            {
                get { return (GeometricEntity)ReferencedFeaturizedEntity; }
            }
        }

        /// <summary>
        /// Set name for a referenced geometric entity, specified by an entity that is being referenced .
        /// </summary>
        /// <param name="referencedEntity">An entity referenced by this class.</param>
        /// <param name="name">Reference name.</param>
        /// <param name="linkType"> link type , choose one from LinearEntity2dReferenceType </param>
        protected void SetGeometricEntityReferenceName(GeometricEntity referencedEntity, string name, string linkType)
        {
            foreach (QualifiedRelation rel in this.GetRelations())
            {

                if (rel.ReferencedEntity == referencedEntity )
                {
                    // Only the first relation matching both entity and link type is renamed. With
                    // no match nothing changes.
                    if ( rel.Type == linkType)
                    {
                        rel.SetName(name);
                        return;
                    }
                }
            }
        }

        protected string GetGeometricEntityReferenceName(GeometricEntity referencedEntity)
        {
            foreach (QualifiedRelation rel in GetRelations())
            {
                // Own relations are searched first, then nested components depth first. A relation
                // named "Edge" in sub-component "Left", inside "Outer", gives "Outer\Left\Edge".
                // Sub-component Names, not qualified names, are joined. The result is null when
                // nothing matches.
                if (rel.ReferencedEntity == referencedEntity)
                {
                    return rel.Name;
                }
            }
            foreach (GeometricComponent subComponent in NestedComponents)
            {
                string linkRole = subComponent.GetGeometricEntityReferenceName(referencedEntity);
                if (linkRole != null)
                {
                    return subComponent.Name + "\\" + linkRole;
                }
            }
            return null;
        }

        protected IEnumerable<GeometricEntityReference> GetGeometricEntityReferences(string linkType)
        {
            foreach (QualifiedRelation relation in GetRelations(linkType))
            {
                // Every relation of the type is wrapped whatever its entity type, so the casts
                // apply on access.
                yield return new GeometricEntityReference(relation);
            }
        }

        protected IEnumerable<GeometricEntityReference> GetGeometricEntityReferences()
        {
            foreach (QualifiedRelation relation in GetRelations())
            {
                yield return new GeometricEntityReference(relation);
            }
        }

        protected IEnumerable<FeaturizedEntityReference> GetFeaturizedEntityReferences()
        {
            foreach (QualifiedRelation relation in GetRelations())
            {
                yield return new FeaturizedEntityReference(relation);
            }
        }
        static private void CheckAndAddObjectSettings(IObjectSpace objectSpace, IObjectSpace sourceObjectSpace, ContextMapping copiedMapping, RalmeNo.ContentManagementModel.ContentManagementModel targetmodel, FeaturizedEntity entity)
        {
            if (entity == null)
                return;

            RalmeNo.ContentManagementModel.ObjectSettings contentManagementSettings = entity.ObjectSettings;

            if (contentManagementSettings != null)
            {
                // The equivalence check means each settings object is copied once per mapping,
                // even when many entities or nested components share it.
                if (copiedMapping.GetEquivalent(contentManagementSettings) == null)
                {
                    RalmeNo.ContentManagementModel.ObjectSettings copiedObjectSettings = RalmeNo.ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(objectSpace, targetmodel, sourceObjectSpace, contentManagementSettings);
                    copiedMapping.Add(contentManagementSettings, copiedObjectSettings);
                }
            }

            RalmeNo.ContentManagementModel.GeometryAspect geometryAspect = entity.GeometryAspect;

            if (geometryAspect != null)
            {
                if (copiedMapping.GetEquivalent(geometryAspect) == null)
                {
                    RalmeNo.ContentManagementModel.GeometryAspect copiedGeometryAspect = RalmeNo.ContentManagementModel.ContentManagementModel.AddGeometryAspectFromLibrary(objectSpace, targetmodel, geometryAspect);
                    copiedMapping.Add(geometryAspect, copiedGeometryAspect);
                }
            }

            //there shouldn't be any profile entities for the object settings checks
            LinearEntity2dInPlan activeProfileEntity = entity as LinearEntity2dInPlan;
            // A plan 2d entity is used as it is, and a 3d entity is replaced by its parent plan
            // entity. The settings of that entity's active profile entity are then added through
            // the same checks.
            if (activeProfileEntity == null)
            {
                LinearEntity3d linearEntity3d = entity as LinearEntity3d;
                if (linearEntity3d != null)
                {
                    activeProfileEntity = linearEntity3d.ParentActiveLinearEntity2dInPlan;
                }
            }

            if ((activeProfileEntity != null) && (activeProfileEntity.ActiveProfileEntity != null))
            {
                CheckAndAddObjectSettings(objectSpace, sourceObjectSpace, copiedMapping, targetmodel, activeProfileEntity.ActiveProfileEntity);
            }
        }

        static private void CheckAndAddDesignStandards(IObjectSpace objectSpace, IObjectSpace sourceObjectSpace, ContextMapping copiedMapping, DataSetModel targetDesignStandardsModel, IRule rule)
        {
            if (rule == null)
                return;

            INamedEntity designStandard = DesignStandardsAccessor.GetDesignStandardFromRule(rule);
            if (designStandard != null)
            {
                // Horizontal and vertical design standards are each copied at most once per
                // mapping.
                if (copiedMapping.GetEquivalent(designStandard) == null)
                {
                    INamedEntity copiedDesignStandard = DesignStandardsAccessor.AddDesignStandardFromLibrary(objectSpace, targetDesignStandardsModel, sourceObjectSpace, designStandard);
                    copiedMapping.Add(designStandard, copiedDesignStandard);
                }
            }

            INamedEntity verticalDesignStandard = DesignStandardsAccessor.GetVerticalDesignStandardFromRule(rule);
            if (verticalDesignStandard != null)
            {
                if (copiedMapping.GetEquivalent(verticalDesignStandard) == null)
                {
                    INamedEntity copiedVerticalDesignStandard = DesignStandardsAccessor.AddVerticalDesignStandardFromLibrary(objectSpace, targetDesignStandardsModel, sourceObjectSpace, verticalDesignStandard);
                    copiedMapping.Add(verticalDesignStandard, copiedVerticalDesignStandard);
                }
            }
        }

        /// <summary>
        ///  Create the context specific object whenever there is a reference
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="sourceObjectSpace"></param>
        /// <param name="targetCivilModel"></param>
        /// <param name="copiedMapping"></param>
        internal void CreateCopyContextReferences(IObjectSpace objectSpace, IObjectSpace sourceObjectSpace, CivilModel targetCivilModel, ContextMapping copiedMapping)
        {
             // Both target models are fetched, or created if missing, before any copying starts.
             RalmeNo.ContentManagementModel.ContentManagementModel targetmodel = targetCivilModel.GetOrCreateDataSetModel<RalmeNo.ContentManagementModel.ContentManagementModel>(objectSpace, RalmeNo.ContentManagementModel.ContentManagementModel.GetFactory(), true);
             DataSetModel targetDesignStandardsModel = DesignStandardsAccessor.GetDesignStandardsModelAndCreateIfDontExist(objectSpace);
            
            // The subclass hook runs before the local entities, rules and nested components are
            // processed.
            CreateCopyContextReferencesInternal(objectSpace, targetCivilModel, copiedMapping);

            //process the local facilities
            var featurizedEntityReferences = GetFeaturizedEntityReferences();
            // iterate all references to featurized entities
            foreach (FeaturizedEntityReference featurizedEntityReference in featurizedEntityReferences)
            {
                CheckAndAddObjectSettings(objectSpace, sourceObjectSpace, copiedMapping, targetmodel, featurizedEntityReference.ReferencedFeaturizedEntity);
            }

            var localrules = this.EmbeddedRules;
            foreach (IRule localRule in localrules)
            {
                CheckAndAddDesignStandards(objectSpace, sourceObjectSpace, copiedMapping, targetDesignStandardsModel, localRule);
            }

            //iterate nested components
            foreach (GeometricComponent nestedComponent in NestedComponents)
            {
                // A nested component's own settings are added before its contents. The shared
                // mapping keeps anything already copied from being copied again.
                CheckAndAddObjectSettings(objectSpace, sourceObjectSpace, copiedMapping, targetmodel, nestedComponent);

                nestedComponent.CreateCopyContextReferences(objectSpace, sourceObjectSpace, targetCivilModel, copiedMapping);
            }
        }

        internal virtual void CreateCopyContextReferencesInternal(IObjectSpace objectSpace, CivilModel targetCivilModel, ContextMapping copiedMapping)
        {
        }

        protected void RemoveGeometricEntityReferences(string linkType)
        {
            RemoveAll(linkType);
        }

        protected IEnumerable<GeometricEntity> GetReferencedGeometricEntities()
        {
            List<GeometricEntity> geometricEntities = new List<GeometricEntity>();
            foreach (QualifiedRelation rel in GetRelations())
            {
                if (rel is QualifiedRelationReferencing)
                {
                    // The list is filled eagerly and holds only referencing relations, not
                    // embedded or held ones. Non-geometric entities come through as null.
                    geometricEntities.Add(rel.ReferencedEntity as GeometricEntity);
                }
            }
            return geometricEntities;
        }

        internal IEnumerable<QualifiedRelation> QualifiedRelations
        {
            get
            {
                return GetRelations();
            }
        }

        /// <summary>
        /// Swaps the geometric references of relations.
        /// </summary>
        /// <param name="contextMappingIn"></param>
        internal virtual void SwapReferences(ContextMapping contextMappingIn)
        {
            List<Entity> processed = new List<Entity>();
            foreach (QualifiedRelation rel in this.QualifiedRelations)
            {
                // Every equivalent is checked before any reference is swapped. A missing or
                // non-Entity equivalent therefore fails before any relation changes.
                if (contextMappingIn.SourceContains(rel.ReferencedEntity))
                {
                    if(! (contextMappingIn.GetEquivalent(rel.ReferencedEntity) is Entity) )
                    {
                        throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("ContextMappinIn.GetEquivalent returns null"));
                    }
                    // An entity referenced by several relations is collected once, so it is
                    // swapped once.
                    if (!processed.Contains(rel.ReferencedEntity))
                    {
                        processed.Add(rel.ReferencedEntity);
                    }
                }
            }

            foreach (var entity in processed)
            {
                this.SwapReferences(entity, contextMappingIn.GetEquivalent(entity) as Entity);
            }
        }

        public override bool IsEmbeddedInComponent
        {
            // This is also true when a nesting component reference is defined, whatever the base
            // class reports.
            get { return base.IsEmbeddedInComponent || m_nestingComponentHolder.IsReferenceDefined; }
        }

        public bool IsEmbeddedInCivilCell
        {
            get
            {
                // True when some ancestor in the nesting chain is a CivilCell, directly or further
                // up.
                return IsEmbeddedInComponent && NestingComponent != null && (NestingComponent.IsEmbeddedInCivilCell || NestingComponent is CivilCell);
            }
        }

        /// <summary> 
        /// Removes this object and embedded objects from their containing ModelSpaces. 
        /// </summary>
        protected IEnumerable<GeometricEntity> DropInternal()
        {
            // Only entities that are GeometricEntity are returned for the caller to persist. Other
            // dropped entities are left out of the result.
            IList<Entity> geometricEntities = base.DropEmbedding();
            IList<GeometricEntity> geometricEntities2 = new List<GeometricEntity>();
            foreach (Entity entity in geometricEntities)
            {
                GeometricEntity geometricEntity = entity as GeometricEntity;
                if (geometricEntity != null)
                {
                    geometricEntities2.Add(geometricEntity);
                }
            }
            if (m_nestedComponentsList != null)
            {
                // Only the nested list is cleared. The name sets keep their entries so that
                // DropGeometricComponent can hand them to the parent model.
                m_nestedComponentsList.Clear();
            }
            return geometricEntities2;
        }

        /// <summary>
        /// Drops this geometric component and all its named and embedded entities from the model space
        /// and deletes this component. 
        /// </summary>
        /// <param name="objectTracker">The object tracker that is creating this component. </param>
        /// <param name="componentToDrop">The geometric component to be dropped and deleted.</param>
        /// <returns>true is being dropped successfully; otherwise false</returns>
        /// <remarks>
        /// Only a top-level component can be dropped. The elements embedded inside this component are
        /// dropped, and its named entities and nested components are moved to the parent geometric model.
        /// However, the items referenced by this component are not deleted because they may be referenced 
        /// by other components.
        /// </remarks>
        /// <example>
        /// The following code example shows how to use the DropGeometricComponent method to drop a 
        /// GeometricComponent.
        /// <code>
        ///  private void DropGeometricComponentExample(RalmeNo.Objects.IObjectTracker objectTracker, GeometricComponent componentToDrop)
        ///   {
        ///     bool result;
        ///     result = GeometricComponent.DropGeometricComponent(objectTracker, componentToDrop);
        ///	    if(result == false)
        ///	    {
        ///		    throw new Exception("Component failed to be dropped.");
        ///	    }
        ///  }
        /// </code>
        /// </example>
        public static bool DropGeometricComponent(IObjectTracker objectTracker, GeometricComponent componentToDrop)
        {
            // Only a top-level component can be dropped. A nested one returns false before
            // anything is touched, so a false result leaves the model unchanged.
            if (componentToDrop.NestingComponent != null)
                return false;
            // Embedded entities are dropped and persisted first. The name sets still hold their
            // entries at this point, and the loops below move them to the model.
            IEnumerable<GeometricEntity> relationEntities = componentToDrop.DropInternal();

            foreach (GeometricEntity entity in relationEntities)
            {
                objectTracker.PersistChanges(entity);
            }

            //Fix all linear entities in the parent geometric model name set
            for (int i = componentToDrop.LinearEntityNameSet.Count-1; i >= 0; i--)
            {
                // Each set is walked from the end because every pass removes the current entry.
                // With 3 entries the indices run 2, 1, 0, and removing index 2 never shifts 0 or
                // 1. Walking forward would skip entries.
                LinearEntity entity = componentToDrop.LinearEntityNameSet[i] as LinearEntity;
                string newName = entity.Name;
                // GetUniqueName picks a key that is unused in the model's set, so an entity whose
                // name already exists at model level is stored under another key instead of
                // clashing.
                string newKey = componentToDrop.GeometricSpace.GeometricModel.LinearEntityNameSet.GetUniqueName(newName, string.Empty);
                // Removal is by the entity's Name, so this relies on the entity's key in the
                // component's set being equal to its Name.
                componentToDrop.LinearEntityNameSet.Remove(newName);
                componentToDrop.GeometricSpace.GeometricModel.LinearEntityNameSet.Add(newKey, entity);
            }

            //Fix all surface entities in the parent geometric model name set
            for (int i = componentToDrop.SurfaceEntityNameSet.Count-1; i >= 0; i--)
            {
                SurfaceEntity entity = componentToDrop.SurfaceEntityNameSet[i] as SurfaceEntity;
                string newName = entity.Name;
                string newKey = componentToDrop.GeometricSpace.GeometricModel.SurfaceEntityNameSet.GetUniqueName(newName, string.Empty);
                componentToDrop.SurfaceEntityNameSet.Remove(newName);
                componentToDrop.GeometricSpace.GeometricModel.SurfaceEntityNameSet.Add(newKey, entity);
            }

            //Fix all solid entities in the parent geometric model name set
            if (componentToDrop.SolidEntityNameSet != null)
            {
                // Solid and featurized sets can be absent on components read from older file
                // formats. In that case nothing is moved.
                for (int i = componentToDrop.SolidEntityNameSet.Count - 1; i >= 0; i--)
                {
                    SolidEntity entity = componentToDrop.SolidEntityNameSet[i] as SolidEntity;
                    string name = entity.Name;
                    string newKey = componentToDrop.GeometricSpace.GeometricModel.SolidEntityNameSet.GetUniqueName(name, string.Empty);
                    componentToDrop.SolidEntityNameSet.Remove(name);
                    componentToDrop.GeometricSpace.GeometricModel.SolidEntityNameSet.Add(newKey, entity);
                }
            }

            //Fix all featurized entities in the parent geometric model name set
            if (componentToDrop.FeaturizedEntityNameSet != null)
            {
                for (int i = componentToDrop.FeaturizedEntityNameSet.Count - 1; i >= 0; i--)
                {
                    FeaturizedEntity entity = componentToDrop.FeaturizedEntityNameSet[i] as FeaturizedEntity;
                    string name = entity.Name;
                    string newKey = componentToDrop.GeometricSpace.GeometricModel.FeaturizedEntityNameSet.GetUniqueName(name, string.Empty);
                    componentToDrop.FeaturizedEntityNameSet.Remove(name);
                    componentToDrop.GeometricSpace.GeometricModel.FeaturizedEntityNameSet.Add(newKey, entity);
                }
            }


            //Fix all point entities in the parent geometric model name set
            for (int i = componentToDrop.PointEntityNameSet.Count-1; i >= 0; i--)
            {
                PointFeaturizedEntity entity = componentToDrop.PointEntityNameSet[i] as PointFeaturizedEntity;
                string oldName = entity.Name;
                string newKey = componentToDrop.GeometricSpace.GeometricModel.PointEntityNameSet.GetUniqueName(oldName, string.Empty);
                // A point named by inheritance is only taken out of the component's set and is not
                // moved to the model. Its key is read back from the object instead of from Name.
                if (!entity.IsNamedByInheritence)
                {
                    
                        componentToDrop.PointEntityNameSet.Remove(oldName);
                        componentToDrop.GeometricSpace.GeometricModel.PointEntityNameSet.Add(newKey, entity);
                    
                }
                else //the point entity is named by inheritence
                {
                    oldName = componentToDrop.PointEntityNameSet.GetNameFromObject(entity);
                    if (!string.IsNullOrEmpty(oldName) )
                    {
                        componentToDrop.PointEntityNameSet.Remove(oldName);
                    }
                }
            }
                
            //then fix those nested components
            
            for (int i = componentToDrop.GeometricComponentNameSet.Count-1; i >= 0; i--)
            {
                // Nested components move to the model's component set, not into another component,
                // and keep their own contents.
                GeometricComponent comp = componentToDrop.GeometricComponentNameSet[i] as GeometricComponent;
                string name = comp.Name;
                string newKey = componentToDrop.GeometricSpace.GeometricModel.GeometricComponentNameSet.GetUniqueName(name, string.Empty);
                componentToDrop.GeometricComponentNameSet.Remove(name);
                componentToDrop.GeometricSpace.GeometricModel.GeometricComponentNameSet.Add(newKey, comp);
            }

            // The model sets that received the moved entries are persisted first, then the
            // component's own sets, which are now empty.
            objectTracker.PersistChanges(componentToDrop.GeometricSpace.GeometricModel.LinearEntityNameSet);
            objectTracker.PersistChanges(componentToDrop.GeometricSpace.GeometricModel.SurfaceEntityNameSet);
            objectTracker.PersistChanges(componentToDrop.GeometricSpace.GeometricModel.PointEntityNameSet);
            objectTracker.PersistChanges(componentToDrop.GeometricSpace.GeometricModel.GeometricComponentNameSet);
            objectTracker.PersistChanges(componentToDrop.GeometricSpace.GeometricModel.SolidEntityNameSet);
            objectTracker.PersistChanges(componentToDrop.GeometricSpace.GeometricModel.FeaturizedEntityNameSet);

            // Update the persistence name sets as well
            objectTracker.PersistChanges(componentToDrop.LinearEntityNameSet);
            objectTracker.PersistChanges(componentToDrop.SurfaceEntityNameSet);
            objectTracker.PersistChanges(componentToDrop.PointEntityNameSet);
            objectTracker.PersistChanges(componentToDrop.GeometricComponentNameSet);
            // The null guards match the ones in the moving loops, for components without solid or
            // featurized sets.
            if (componentToDrop.SolidEntityNameSet != null)
            { 
                objectTracker.PersistChanges(componentToDrop.SolidEntityNameSet);
            }
            if (componentToDrop.FeaturizedEntityNameSet != null)
            {
                objectTracker.PersistChanges(componentToDrop.FeaturizedEntityNameSet);
            }

            // The emptied component is persisted before MarkForDeletion and again after it, so
            // both its final state and its deletion reach the tracker.
            objectTracker.PersistChanges(componentToDrop);
            objectTracker.MarkForDeletion(componentToDrop);
            objectTracker.PersistChanges(componentToDrop);
            return true;
        }
        /// <summary>
        /// Gets the collection of named point elements.
        /// </summary>
        /// <remarks>
        /// This method returns only the entities of type PointEntity. The returned dictionary also
        /// contains possible references to elements that are created via the GeometriElement
        /// creation rules.
        /// </remarks>
        public PointEntityNameSet PointEntityNameSet
        {
            get
            {
                // The "as" cast returns null when the holder is empty or holds another type.
                return m_pointEntityNameSetHolder.ObjectReference as PointEntityNameSet;
            }
        }

        /// <summary>
        /// Gets the collection of named 3d and 2d linear elements.
        /// </summary>
        /// <remarks>
        /// This method returns only the entities of type LinearEntity3d and LinearEntity2d. 
        /// The returned dictionary also contains possible references to elements that are created 
        /// via the LinearEntity creation rules.
        /// </remarks>
        public LinearEntityNameSet LinearEntityNameSet 
        { 
            get 
            {
                return m_linearEntityNameSetHolder.ObjectReference as LinearEntityNameSet;
            } 
        }

        /// <summary>
        /// Gets the collection of named 3D surface elements.
        /// </summary>
        /// <remarks>
        /// This method returns only the entities of type SurfaceEntity. The 
        /// returned dictionary also contains possible references to elements 
        /// that are created via the LinearEntity creation rules.
        /// </remarks>
        public SurfaceEntityNameSet SurfaceEntityNameSet 
        { 
            get 
            {
                return m_surfaceEntityNameSetHolder.ObjectReference as SurfaceEntityNameSet;
            } 
        }

        /// <summary>
        /// Gets the collection of named sub-components.
        /// </summary>
        /// <remarks>
        /// This method returns only the entities of type GeometricComponent. The 
        /// returned dictionary also contains possible references to components 
        /// that are created via the GeometricComponent creation rules.
        /// </remarks>
        public GeometricComponentNameSet GeometricComponentNameSet 
        { 
            get 
            {
                return m_geometricComponentNameSetHolder.ObjectReference as GeometricComponentNameSet;
            } 
        }
 
        /// <summary>
        /// Gets the collection of named solid entity elements.
        /// </summary>
        /// <remarks>
        /// This method returns solid entities. 
        /// </remarks>
        public SolidEntityNameSet SolidEntityNameSet
        {
            get
            {
                return m_solidEntityNameSetHolder.ObjectReference as SolidEntityNameSet;
            }
        }

        /// <summary>
        /// Gets the collection of named featurized entity elements.
        /// </summary>
        /// <remarks>
        /// This method returns featurized entities. 
        /// </remarks>
        public FeaturizedEntityNameSet FeaturizedEntityNameSet
        {
            get
            {
                return m_featurizedEntityNameSetHolder.ObjectReference as FeaturizedEntityNameSet;
            }
        }
    }
}
