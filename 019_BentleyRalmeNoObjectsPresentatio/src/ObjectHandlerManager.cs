/*
 * Keeps one ObjectHandlerManager that maps each domain object type to a HandlerBucket of handlers
 * and providers. It turns ObjectKeys into objects through the active object space or the
 * registered ObjectKeySpaces, then passes draw, description, property, filter, manipulator, action
 * and navigation requests to the handler found for that object. It also builds the presentation
 * schema that provider classes are added to, and derives "_Published" copies of presentation
 * schemas that are filled with copied values while publishing is announced. Initialize must run
 * before any call that touches the session manager, handler provider or graphic editor, and
 * SetObjectSpace supplies the space most key lookups read. Dispatcher entry points run through the
 * ManagedCallBack wrappers, which send exceptions to the exception manager and return a fallback
 * value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Bentley.Collections;
using Bentley.EC.Controls;
using Bentley.EC.Persistence;
using Bentley.ECObjects;
using Bentley.ECObjects.Expressions;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Standards;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.RalmeNo.Objects.Presentation.MSCommands;
using Bentley.RalmeNo.ResourceManager;
using Bentley.RalmeNo.UI.Controls;

namespace Bentley.RalmeNo.Objects.Presentation
    {
    using ECObjects = Bentley.ECObjects.ECObjects;

    public partial class ObjectHandlerManager : IHandlerDispatcher, IGraphicBuilder
        { 
#region Member Variables
        internal const string LOCALIZABLE_STRINGS_RESOURCES_ROOT = "Bentley.RalmeNo.Objects.Presentation.LocalizableStrings";
        /// <summary>
        /// Prefix for relationship classes that GetPropertiesForECGridInternal creates on demand.
        /// The full name is prefix + first class name + "__" + other class name, so classes A and B
        /// give "ECGRID_REL__A__B". Schema keeps each one, so later calls for the same pair reuse
        /// it.
        /// </summary>
        internal const string TEMPORARY_ECGRID_RELATIONSHIP = "ECGRID_REL__";
        /// <summary>
        /// Tree provider name under which GetNavObjectForSelection looks up and pools navigator
        /// nodes, and under which InvalidateObjectSpace removes them.
        /// </summary>
        public  const string SELECTION_TREE                 = "SelectionTree";
        /// <summary>
        /// Also used as a command name: RegisterManipulatorControlProvider and RegisterRootNode
        /// register nothing unless CommandFilter reports this command as available.
        /// </summary>
        public  const string GEOMETRY_TREE                  = "GEOMETRY";        
        public  const string CIVIL_BROWSER_TREE             = "CivilBrowser";        
        private const string ELEMENT_INFO                   = "navigatorPropertyPane";
        private const string QUICK_INFO                     = "QuickInfo";
        public  const string MS_GEOMETRYCATEGORY             = "Geometry";
        public  const string MS_GENERALCATEGORY              = "General";
        /// <summary>
        /// FilterProperty compares the incoming property enabler name against these names to choose
        /// which filters run.
        /// </summary>
        public  const string MS_PROPS_PROPERTY_ENABLER_NAME  = "ElementECProvider";
        public  const string MS_EXTENDEDCATEGORY             = "Extended";
        public  const string MS_ECXATTRIBUTE_PROPERTY_ENABLER_NAME = "ECXAProvider";
        /// <summary>
        /// The two civil enabler names send filtering to the ObjectHandler itself. Any other
        /// enabler, and the element enabler with the Geometry category, sends it to the registered
        /// PropertiesProvider filters instead.
        /// </summary>
        public  const string CIVIL_OBJECTS_PROPERTY_ENABLER_NAME   = "Bentley.RalmeNo.Objects.PropertyEnabler";
        public  const string CIVIL_NAVNODE_PROPERTY_ENABLER_NAME   = "Bentley.RalmeNo.Objects.NavPropertyEnabler";
        public  const string CIVIL_GEOMETRY_PROPERTY_ENABLER_NAME  = "Bentley.RalmeNo.Geometry.PropertyEnabler";
        /// <summary>
        /// Name of the lightweight class that BasePresentationClass creates on first use and
        /// CreatePresentationSchema adds to the base schema.
        /// </summary>
        private const string CIF_BASEPRESENTATIONCLASSNAME      = "CivilPresentation";
        /// <summary>
        /// The five relationship class names below are created by CreatePresentationSchema and read
        /// back by the properties of the same names.
        /// </summary>
        private const string NAVOBJECTTONAVOBJECT_RELCLASSNAME  = "NavObjectToNavObject";
        private const string ANYNODETONAVOBJECT_RELCLASSNAME    = "AnyNodeToNavObject";
        private const string NAVOBJECTTOITEMTYPES_RELCLASSNAME  = "NavObjectToItemTypes";
        private const string SELECTIONNODETONAVOBJECT_RELCLASSNAME  = "SelectionNodeToNavObject";
        private const string PRESENTATIONRELATIONSHIP_RELCLASSNAME  = "PresentationRelationship";
        /// <summary>
        /// Class and property names of the attribute that ORDBridgeCustomAttributeClass builds. The
        /// QuantityType and FeatureType names are also given to the integer properties of the class
        /// that GetCustomAttributeClass creates.
        /// </summary>
        private const string PUBLISHCUSTOMATTRIBUTECLASSNAME    = "PublishCustomAttributesClass";
        private const string QUANTITYTYPEATTRIBUTEPROPERTYNAME  = "QuantityType";
        private const string FEATURETYPEATTRIBUTEPROPERTYNAME   = "FeatureType";
        /// <summary>
        /// ExtendedData key under which CopyFormattingFlag stores the source domain object on a
        /// published instance that has station or distance-along properties.
        /// </summary>
        public  const string ASSOCIATEDCIFOBJECT                = "AssociatedCifObject";
        /// <summary>
        /// Created on first read of Instance. Reset clears its registries but keeps this same
        /// object.
        /// </summary>
        private static ObjectHandlerManager        s_instance;
        /// <summary>
        /// Keyed by exact runtime type. GetHandlerBucket(object) does not climb base types; only
        /// the provider-collecting helpers and FilterManipulatorControl walk the BaseType chain.
        /// </summary>
        private Dictionary<Type, HandlerBucket>    m_handlers = new Dictionary<Type, HandlerBucket>();
        private IHandlerProvider                   m_provider;
        /// <summary>
        /// Set to true by InvalidateObjectSpace and back to false by SetObjectSpace.
        /// ObjectSpaceDisposed also reports true whenever no active space is set.
        /// </summary>
        private bool                               m_objectSpaceDisposed;
        /// <summary>
        /// Asked in registration order for keys that are not object-space keys, and the first
        /// non-null answer wins. The constructor registers TypeKeyObjectSpace first. ResetInstance
        /// clears the whole list, that entry included.
        /// </summary>
        private List<ObjectKeySpace>               m_objectKeySpaces;
        /// <summary>
        /// Isolated copy of the space passed to SetObjectSpace. Most key lookups, command handlers
        /// and manipulators read it.
        /// </summary>
        private IObjectSpace                       m_objectSpace;
        /// <summary>
        /// Separate isolated copy that only the Draw and DrawCut callbacks read.
        /// InvalidateObjectSpace leaves it in place; those callbacks return early through
        /// ObjectSpaceDisposed for object-space keys instead.
        /// </summary>
        private IObjectSpace                       m_objectSpaceForDraw;
        /// <summary>
        /// Set only through SetPropertiesObjectSpace. When non-null it takes priority over
        /// m_objectSpace in GetPropertiesForPropertyPane and IncludeInIModel.
        /// GetPublishedPresentationProperties resolves objects from it.
        /// </summary>
        private IObjectSpace                       m_propertiesObjectSpace;
        /// <summary>
        /// Created from m_objectSpace on the first GetNavObjectForSelection call.
        /// InvalidateObjectSpace disposes it and clears it.
        /// </summary>
        private IObjectSpace                       m_selectionTreeObjectSpace;
        /// <summary>
        /// It is non-null only while DrawTransients runs, because its finally block resets it even
        /// when drawing throws.
        /// </summary>
        private IObjectSpace                       m_objectSpaceForDynamics;        // In DrawTransients only, use this ObjectSpace instead of the above.
        private List<AgendaHandler>                m_agendaHandlers = new List<AgendaHandler>();
        private IGraphicEditor                     m_graphicEditor;
        private Bentley.RalmeNo.CadSystem.ISessionManager m_sessionManager;
        private IECSchema                          m_schema;
        private IECSchema                          m_PublishCustomAttributesSchema;
        /// <summary>
        /// Keyed by schema name, so adding a schema with an existing name replaces the earlier one.
        /// SchemaLocator searches these after the base schemas.
        /// </summary>
        private IDictionary<string, IECSchema>     PresentationSchemas { get; } = new Dictionary<string, IECSchema>();
        private static LightweightClass            m_basePresentationClass;
        private ActionMenuActivator                m_actionMenuActivator;
        private IInputManager                      m_inputManager;
        private Bentley.RalmeNo.CadSystem.IDesignFile m_designFile;
        private IPreviewWindow                     m_previewWindow;
        private DrawTransientFilterOutDelegate     m_drawTransientFilterOutDelegate;       // This delegate can be optionally set prior to calling DrawTransients.
        /// <summary>
        /// Set by AnnouncePublishing. While it is false,
        /// GetPublishedPresentationProperties(ObjectKey) returns null. While it is true,
        /// GetProperties still collects friend properties for objects whose handler command is
        /// unavailable.
        /// </summary>
        private bool                               m_isPublishing;
        /// <summary>
        /// Published copy of m_schema, built on the first request that needs it and reused after
        /// that.
        /// </summary>
        private IECSchema                          m_publishedPresentationSchema;
        /// <summary>
        /// Published copies of the PublishedSchemas entries, keyed by published name. They are
        /// filled in bulk only while the dictionary is empty. After
        /// WritePublishedPresentationSchema, AddSchemaToPublishedSchema adds each new one here as
        /// well.
        /// </summary>
        private IDictionary<string, IECSchema>     m_additionalPublishedPresentationSchema = new Dictionary<string, IECSchema>();
        private IDictionary<string, IECSchema>     PublishedSchemas { get; } = new Dictionary<string, IECSchema>();
        /// <summary>
        /// Class name mapped to true means the class is left out when building with
        /// m_publishingClassFlagFilter set, and false means it is kept. CreatePublishedRequirements
        /// seeds every base schema class with true, and AddPropertiesProviderToSchema updates
        /// entries while filtering is enforced.
        /// </summary>
        private IDictionary <string, bool>         m_classesNotPublish = new Dictionary<string, bool> ();
        /// <summary>
        /// Maps a filtered-out class name to the name of the class that absorbs its values in the
        /// private ConcatenateClasses.
        /// </summary>
        private IDictionary <string, string>       m_concatenatedClasses = new Dictionary<string, string>();
        /// <summary>
        /// Filled by EnforceFiltering with domain types. RegisterPropertiesProvider adds the type
        /// of any provider registered for one of those types or a subclass of one.
        /// </summary>
        private HashSet<Type>                      m_domainClassesNotPublish = new HashSet<Type>();
        private bool                               m_disablePresentationProperties = false;
        /// <summary>
        /// Holds the published schema while it is being built. CreatePublishedPresentationSchema
        /// sets it and AddToPublishedPresentationSchema clears it.
        /// </summary>
        private IECSchema                          m_creatingSchema;
        /// <summary>
        /// Name of the attribute class, and of its integer property, that CopyFormattingFlag reads
        /// from target properties and compares against CustomPropertyTypes.
        /// </summary>
        private const string                       s_CustomTypeAttributeClassName  = "CIFCustomAttribute";
        private const string                       s_CustomTypeAttributePropertyName  = "PropertyType";
        private static IECClass                    m_ordPublishCustomAttribute;
        private RalmeNo.Logger                      m_logger;
        /// <summary>
        /// True only while GetPublishedPresentationSchemas first builds
        /// m_publishedPresentationSchema. Only then does AddClassToPublishedPresentationSchema skip
        /// classes flagged true in m_classesNotPublish.
        /// </summary>
        private bool                               m_publishingClassFlagFilter = false;

        /// <summary>
        /// When true, the dispatcher's GetPropertiesForPropertyPane returns an empty list.
        /// EnforceFiltering sets it to true.
        /// </summary>
        internal bool DisablePresentationProperties
            {
            get { return m_disablePresentationProperties; }
            set
                {
                m_disablePresentationProperties = value;
                }
            }

        /// <summary>
        /// Created on first use and named after the runtime type of this manager.
        /// </summary>
        internal Bentley.RalmeNo.Logger Logger
            {
            get
                {
                if(null == m_logger)
                    {
                    m_logger = new RalmeNo.Logger(GetType().ToString());
                    }
                return m_logger;
                }
            }

        /// <summary>
        /// These relationship accessors read m_schema directly rather than Schema, so Schema must
        /// have been created first. The as-cast yields null when the named class is missing or is
        /// not a relationship class.
        /// </summary>
        internal ECRelationshipClass PresentationRelationship
            {
            get
                {
                return m_schema.GetClass(PRESENTATIONRELATIONSHIP_RELCLASSNAME) as ECRelationshipClass;
                }
            }

        internal ECRelationshipClass NavObjectToNavObject
            {
            get
                {
                return m_schema.GetClass(NAVOBJECTTONAVOBJECT_RELCLASSNAME) as ECRelationshipClass;
                }
            }

        internal ECRelationshipClass AnyNodeToNavObject
            {
            get
                {
                return m_schema.GetClass(ANYNODETONAVOBJECT_RELCLASSNAME) as ECRelationshipClass;
                }
            }

        internal ECRelationshipClass SelectionNodeToNavObject
            {
            get
                {
                return m_schema.GetClass(SELECTIONNODETONAVOBJECT_RELCLASSNAME) as ECRelationshipClass;
                }
            }

        internal ECRelationshipClass NavObjectToItemTypes
            {
            get
                {
                return m_schema.GetClass(NAVOBJECTTOITEMTYPES_RELCLASSNAME) as ECRelationshipClass;
                }
            }


#endregion  // Member Variables

#region Construction

        /// <summary>
        /// Private so that instances come only from Instance. Registering TypeKeyObjectSpace here
        /// lets a System.Type act as its own ObjectKey in every key lookup.
        /// </summary>
        private ObjectHandlerManager()
            {
            GraphicBuilderManager.GetInstance().RegisterBuilder (this);
            RegisterAlternateObjectKeySpace(new TypeKeyObjectSpace());
            }

        /// <summary>
        /// Clears friend providers, key spaces, agenda handlers and all handler buckets. Object
        /// spaces, schemas and Initialize's subscriptions stay. Because the TypeKeyObjectSpace is
        /// cleared too, Type keys stop resolving until a key space is registered again.
        /// </summary>
        public void ResetInstance()
            {
            FriendsManager.GetInstance().Reset();
            if (m_objectKeySpaces != null)
                {
                m_objectKeySpaces.Clear();
                }
            if (m_agendaHandlers != null)
                {
                m_agendaHandlers.Clear();
                }
            if (m_handlers != null)
                {
                m_handlers.Clear();
                }
            }

        /// <summary>
        /// Called when active model changes.
        /// </summary>
        private void m_cadSessionManager_NewDesignFileEvent(object sender, CadSystem.NewDesignFileEventArgs e)
            {
            // Acts only before a design-file switch, so the tree can restore its default selection
            // provider while the old file is still current.
            if (e.WhenCode == CadSystem.NewDesignFileEventArgs.When.AnticipateChange)
                {
                TreeManager.Instance.CheckRestoreDefaultSelectionProvider();
                }
            }

        private void m_cadSessionManager_ModelChangeEvent(object sender, CadSystem.ModelChangedEventArg args)
            {
            // Only a model addition that is not flagged as a friend triggers the tree's
            // active-model handling; every other model change is ignored.
            if (args.Change == CadSystem.ModelChangedEventArg.ChangeType.ModelAdded && !args.IsFriend)
                {
                TreeManager.Instance.ActiveModelChange();
                }
            }

        public static ObjectHandlerManager Instance
            {
            get
                {
                // Lazy creation runs the constructor, which registers the graphic builder and the
                // Type key space on first access.
                if (s_instance == null)
                    s_instance = new ObjectHandlerManager();
                return s_instance;
                }
            }

        public static void Reset()
            {
            // Does nothing when Instance has never been read, so calling it early creates nothing.
            if (s_instance != null)
                s_instance.ResetInstance();
            }

        public Bentley.RalmeNo.CadSystem.ISessionManager SessionManager
            {
            get
                {
                return m_sessionManager;
                }
            }

        /// <summary>
        /// Stores the collaborators, subscribes to session events, registers this manager as the
        /// provider's dispatcher and adds the two expression symbol providers. sessionManager and
        /// provider are dereferenced immediately, so both must be non-null. viewManager may be
        /// null, in which case no edit action source is added.
        /// </summary>
        public void Initialize(IInputManager inputManager, IHandlerProvider provider, IGraphicEditor graphicEditor, 
            Bentley.RalmeNo.CadSystem.ISessionManager sessionManager, IViewManager viewManager, Bentley.RalmeNo.CadSystem.IDesignFile designFile)
            {
            m_inputManager = inputManager;
            m_provider = provider;
            m_graphicEditor = graphicEditor;
            m_sessionManager = sessionManager;
            m_sessionManager.ModelChangeEvent += new Bentley.RalmeNo.CadSystem.ModelChangeEventHandler(m_cadSessionManager_ModelChangeEvent);
            m_sessionManager.NewDesignFileEvent += new EventHandler<Bentley.RalmeNo.CadSystem.NewDesignFileEventArgs>(m_cadSessionManager_NewDesignFileEvent);

            m_provider.RegisterHandlerDispatcher(this);
            ECSymbolProviderManager.GlobalSymbolProviderManager.AddSymbolsProvider(CivilElementPropertiesSymbolsProvider.GetInstance());
            ECSymbolProviderManager.GlobalSymbolProviderManager.AddSymbolsProvider(new CivilExpressionNameSymbolsProvider());
            if (viewManager != null) // Unit Testing....
                {
                EditActionSource editActionsSource = new EditActionSource(viewManager);
                m_sessionManager.AddEditActionSource(editActionsSource);
                }

            // Kept for AllowsQuickTools, which reads its DWGMode flag.
            m_designFile = designFile;
            }

        public IHandlerProvider HandlerProvider
            {
            get
                {
                return m_provider;
                }
            }

        #endregion // Construction

        #region Accessors/Mutators

        /// <summary>
        /// Does nothing for null or for a space related to the current one. Otherwise it
        /// invalidates the current space and stores two distinct isolated copies, one for general
        /// lookups and one for drawing. With refreshTrees false, the old roots are neither wiped
        /// nor refreshed. A space related to the current one is ignored, so
        /// RefreshPropertiesObjectSpace invalidates first to force a replacement.
        /// </summary>
        public void SetObjectSpace (IObjectSpace objectSpace, bool refreshTrees = true)
            {
            if (objectSpace != null)
                {
                if (m_objectSpace == null || !objectSpace.IsRelatedTo (m_objectSpace))
                    {
                    // Invalidation has to come first: it disposes the old space and removes
                    // selection-tree nodes pooled against it before the fields are overwritten.
                    InvalidateObjectSpace (refreshTrees);
                    m_objectSpace = objectSpace.GetIsolated();
                    m_objectSpaceForDraw = objectSpace.GetIsolated();
                    if(refreshTrees)
                        {
                        TreeManager.Instance.RefreshRoots (m_objectSpace);
                        }
                    m_objectSpaceDisposed = false;
                    }
                }
            }

        /// <summary>
        /// Invalidates the Active ObjectSpace associated with Trees and CIvil Geometry. Use SetObjectSpace to set a new ObjectSpace.
        /// </summary>
        public void InvalidateObjectSpace(bool wipeTree = true)
            {
            // No-op when no active space is set. The draw copy and the properties space are not
            // touched here.
            if (m_objectSpace != null)
                {
                if(wipeTree)
                    {
                    TreeManager.Instance.RefreshRoots(null);
                    }

                // Pooled selection-tree nodes are removed before the spaces are disposed, because
                // the pool entries are keyed by the selection-tree space.
                NavigatorNodePool.Instance.RemoveAll(SELECTION_TREE, m_selectionTreeObjectSpace);
                m_objectSpace.Dispose();
                if (m_selectionTreeObjectSpace != null)
                    {
                    m_selectionTreeObjectSpace.Dispose();
                    }
                m_objectSpace = null;
                m_selectionTreeObjectSpace = null;
                // Every later object-space-key request through Draw, DrawCut, GetCommandHandler or
                // CallDrawHandler now returns early until SetObjectSpace is called again.
                m_objectSpaceDisposed = true;
                }
            }


        public void InvalidateObjectSpace(IObjectSpace objectSpace)
            {
            // Handles the secondary tree context "SelectionTree_2", which
            // GetNavObjectForPropertyObjectSpace also uses. It disposes only the space passed in
            // and leaves every field of this manager unchanged.
            if (objectSpace != null)
                {
                NavigatorNodePool.Instance.RemoveAll("SelectionTree_2", objectSpace);
                objectSpace.Dispose();
                }
            }

        public void RefreshPropertiesObjectSpace()
            {
            // The isolated copy is taken before invalidating because InvalidateObjectSpace
            // disposes m_objectSpace. Once m_objectSpace is null, SetObjectSpace skips its
            // relation check and accepts the copy. Trees are neither wiped nor refreshed.
            if(m_objectSpace != null)
                {
                IObjectSpace iso = m_objectSpace.GetIsolated();
                InvalidateObjectSpace(false);
                SetObjectSpace(iso, false);
                }
            }

        /// <summary>
        /// This method returns true if the objectSpace is null, or m_objectSpaceDisposed is true, indicating that the objectspace was previously disposed
        /// </summary>
        public bool ObjectSpaceDisposed
            {
            get
                {
                // True either after an explicit invalidation or when no space was ever set.
                return m_objectSpaceDisposed || m_objectSpace == null;
                }
            }

        public bool InActiveReferenceFile
            {
            get
                {
                // Reads the session manager, so Initialize must have run.
                return m_sessionManager.IsInActiveReferenceMode;
                }
            }

        public static IObjectSpace GetAssociatedObjectSpace (IECInstance ecInstance)
            {
            IObjectSpace objectSpace;
            // Returns null when the instance carries no associated space instead of throwing.
            return NamedValueAccessor<ObjectSpaceAccessor, IObjectSpace>.TryGetFrom (ecInstance, out objectSpace) ? objectSpace : null;
            }

        public static IObjectSpace GetAssociatedObjectSpace (IECPropertyValue propertyValue)
            {
            return GetAssociatedObjectSpace (propertyValue.Instance);
            }

        public static bool GetIfEventLinked (IECInstance ecInstance)
            {
            bool linked;
            // An instance without the flag reports false.
            return (NamedValueAccessor<EventLinkedAccessor, bool>.TryGetFrom (ecInstance, out linked)) ? linked : false;
            }

        public static void AssociateObjectSpace (IObjectSpace objectSpace, IECInstance ecInstance)
            {
            // The NoEvents call first detaches the handler and clears the flag, so attaching again
            // here leaves exactly one subscription. Calling this twice for the same instance still
            // leaves a single handler.
            AssociateObjectSpaceNoEvents (objectSpace, ecInstance);

            ecInstance.ECPropertyValueChanged += ecInstance_ECPropertyValueChanged;
            // Marks the instance so GetIfEventLinked reports that its property changes are
            // persisted automatically.
            NamedValueAccessor<EventLinkedAccessor, bool>.SetIn (ecInstance, true);
            }

        public static void AssociateObjectSpaceNoEvents (IObjectSpace objectSpace, IECInstance ecInstance)
            {
            // The first association wins: an instance already tied to a space keeps that space,
            // and the objectSpace argument is ignored.
            if (!NamedValueAccessor<ObjectSpaceAccessor, IObjectSpace>.IsContainedIn (ecInstance))
                {
                NamedValueAccessor<ObjectSpaceAccessor, IObjectSpace>.SetIn (ecInstance, objectSpace);
                }

              PresentationLightweightInstanceBase presentationInstance = ecInstance as PresentationLightweightInstanceBase;
              if(null != presentationInstance)
                    {
                    // Presentation instances get their instance id initialized at association
                    // time.
                    presentationInstance.InititializeInstanceIdInternal();
                    }

            // Detaching the change handler means later edits to this instance are not journaled or
            // persisted by ecInstance_ECPropertyValueChanged.
            ecInstance.ECPropertyValueChanged -= ecInstance_ECPropertyValueChanged;
            NamedValueAccessor<EventLinkedAccessor, bool>.RemoveFrom (ecInstance);
            }

        public static void RemoveAssociatedObjectSpace (IECInstance ecInstance)
            {
            // Removes the association and the event link together, so the instance no longer
            // reports a space or persists edits.
            NamedValueAccessor<ObjectSpaceAccessor, IObjectSpace>.RemoveFrom (ecInstance);

            ecInstance.ECPropertyValueChanged -= ecInstance_ECPropertyValueChanged;
            NamedValueAccessor<EventLinkedAccessor, bool>.RemoveFrom (ecInstance);
            }

        /// <summary>
        /// Registers an ObjectHandler
        /// </summary>
        /// <param name="domainClass">Type of object</param>
        /// <param name="handler">object instance to handle objects of type domainClass</param>
        public void RegisterObjectHandler(Type domainClass, ObjectHandler handler)
            {
            // AddObjectHandler keeps only the first bucket for a type. If a provider registration
            // already created an empty bucket for domainClass, this handler is not stored there,
            // so object handlers should be registered before the providers of the same type.
            AddObjectHandler(domainClass, handler);
            }

        public void RegisterCommandHandlerProvider(Type domainClass, CommandHandlerProvider handler)
            {
            // Passing true creates an empty bucket when none exists, and that call throws for a
            // null type. The same pattern is used by the other provider registrations below.
            HandlerBucket bucket = GetHandlerBucket(domainClass, true);
            if(null != bucket)
                {
                bucket.SetCommandHandlerProvider(handler);
                }
            }

        public void RegisterManipulatorProvider(Type domainClass, ManipulatorProvider handler)
            {
            HandlerBucket bucket = GetHandlerBucket(domainClass, true);
            if (null != bucket)
                {
                bucket.SetManipulatorProvider(handler);
                }
            }

        public void RegisterSubObjectHandler(Type domainClass, ISubObjectHandler handler)
            {
            // Passes false, so a sub-handler for a type that has no bucket yet is silently
            // dropped.
            HandlerBucket bucket = GetHandlerBucket(domainClass, false);
            if (null != bucket)
                {
                bucket.AddSubHandler(domainClass, handler);
                }
            }

        /// <summary>
        /// Adds the provider's classes to the presentation schema and, while filtering is enforced,
        /// records whether each class and its first-base chain may be published.
        /// </summary>
        private void AddPropertiesProviderToSchema(PropertiesProvider propertiesProvider)
            {
            IList<LightweightClass> classes = new List<LightweightClass>();
            propertiesProvider.GetClasses(null, classes);
            foreach (LightweightClass lwCls in classes)
                {
                // Only classes not yet attached to a schema are added, so a class shared by two
                // providers is added once and keeps the first provider's categories.
                if (null == lwCls.Schema)
                    {
                    Schema.AddClass(lwCls);

                    // Create a ECCustomAttribute instance for the class to store the text field path.
                    IList<string> categories = new List<string>(propertiesProvider.PropertyCategories);
                    if (categories.Count > 0)
                        {
                        // Categories are separated by @"|"
                        string categoryStr = String.Join(@"|", categories.ToArray());
                        IECInstance cifCustomizedECSchemaForCivil = Schema[CifSchemaConsts.TextFieldPathAttributeClassName].CreateInstance();
                        cifCustomizedECSchemaForCivil[CifSchemaConsts.TextFieldPathPropertyName].NativeValue = categoryStr;
                        lwCls.SetCustomAttribute(cifCustomizedECSchemaForCivil);
                        }
                    }

                // This bookkeeping only runs after EnforceFiltering has registered at least one
                // type.
                if (m_domainClassesNotPublish.Count > 0)
                    {
                    // Walks the class and its first base class upward. The break below, taken when
                    // a class has no bases, ends the loop.
                    for (IECClass ecClass = lwCls; null != ecClass; ecClass = ecClass.BaseClasses[0])
                        {
                        // A class already marked false (publishable) stays publishable, so one
                        // registration from an unfiltered provider outweighs any filtered one. For
                        // example, class C from filtered provider P1 becomes true, then becomes
                        // false when unfiltered P2 registers it, and filtered P3 afterwards leaves
                        // it false.
                        bool filtered = m_classesNotPublish.ContainsKey(ecClass.Name) && !m_classesNotPublish[ecClass.Name];
                        if (m_domainClassesNotPublish.Contains(propertiesProvider.GetType()))
                            {
                            if (!filtered)
                                {
                                m_classesNotPublish.Remove(ecClass.Name);
                                m_classesNotPublish.Add(ecClass.Name, true);
                                }
                            }
                        else
                            {
                            m_classesNotPublish.Remove(ecClass.Name);
                            m_classesNotPublish.Add(ecClass.Name, false);
                            }
                        if (!ecClass.HasBaseClasses)
                            {
                            break;
                            }
                        }
                    }
                }
            }

        /// <summary>
        /// Besides storing the provider, it propagates filtering: if domainClass is, or derives
        /// from, a type given to EnforceFiltering, the provider's own type joins the filtered set
        /// before its classes are added.
        /// </summary>
        public void RegisterPropertiesProvider(Type domainClass, PropertiesProvider propertiesProvider)
            {
            HandlerBucket bucket = GetHandlerBucket(domainClass, true);
            if (null != bucket)
                {
                bucket.PropertiesProvider = propertiesProvider;
                foreach (Type t in m_domainClassesNotPublish)
                    {
                    if (!m_domainClassesNotPublish.Contains(propertiesProvider.GetType()))
                        {
                        if (domainClass.Equals(t) || domainClass.IsSubclassOf(t))
                            {
                            // The break right after Add ends the enumeration, since continuing to
                            // enumerate a HashSet after modifying it would throw.
                            m_domainClassesNotPublish.Add(propertiesProvider.GetType());
                            break;
                            }
                        }
                    }
                AddPropertiesProviderToSchema(propertiesProvider);
                }
            }

        /// <summary>
        /// Registers a PropertiesProvider that will provide properties that MicroStation will display.
        /// </summary>
        /// <param name="domainClass">The class type of the object that should use this properties provider.</param>
        /// <param name="propertiesProvider">The provider responsible for providing the properties.</param>
        public void RegisterMSPropertiesProvider(Type domainClass, PropertiesProvider propertiesProvider)
            {
            // MS providers skip the filtered-type propagation, but their classes still go through
            // AddPropertiesProviderToSchema.
            HandlerBucket bucket = GetHandlerBucket(domainClass, true);
            if (null != bucket)
                {
                bucket.MSPropertiesProvider = propertiesProvider;
                AddPropertiesProviderToSchema(propertiesProvider);
                }
            }

        public void RegisterPropertiesProvider(Type domainClass, PropertiesProvider propertiesProvider, string displayName)
            {
            // Unlike the two-argument overload, this one first looks without creating a bucket. If
            // none exists it registers a DefaultHandler with the given display name, so the type
            // gets a handler as well as properties.
            HandlerBucket bucket = GetHandlerBucket(domainClass, false);
            if (bucket == null)
                {
                AddObjectHandler(domainClass, new DefaultHandler(displayName));
                bucket = GetHandlerBucket(domainClass, false);
                }
            if (null != bucket)
                {
                bucket.PropertiesProvider = propertiesProvider;
                AddPropertiesProviderToSchema(propertiesProvider);
                }
            }

        /// <summary>
        /// Registers a provider of manipulator controls which might be used in defining PropertyControl actions in the QuickTool box.
        /// </summary>
        public void RegisterManipulatorControlProvider(Type domainClass, IManipulatorControlProvider manipulatorControlsProvider)
            {
            // When the Geometry command is unavailable, the provider is not registered and no
            // bucket is created.
            if (CommandFilter.CommandAvailable(GEOMETRY_TREE))
                {
                HandlerBucket bucket = GetHandlerBucket(domainClass, true);
                if (null != bucket)
                    {
                    bucket.ManipulatorControlProvider = manipulatorControlsProvider;
                    }
                }
            }

        public void RegisterActionControlProvider(Type domainClass, ActionsProvider actionControlProvider)
            {
            HandlerBucket bucket = GetHandlerBucket(domainClass, true);
            if (null != bucket)
                {
                bucket.ActionControlProvider = actionControlProvider;
                }
            }


        public void RegisterActionMenuActivator(ActionMenuActivator actionMenuActivator)
            {
            // Only one activator is kept; a later call replaces it. GetObjectManipulator passes it
            // to each ComplexManipulatorBase.
            m_actionMenuActivator = actionMenuActivator;
            }

        public void RegisterExtendedPropertiesProvider(Type domainClass, PropertiesProvider propertiesProvider)
            {
            HandlerBucket bucket = GetHandlerBucket(domainClass, true);
            if (null != bucket)
                {
                bucket.ExtendedPropertiesProvider = propertiesProvider;
                }
            }

        public void RegisterRootNode(RootNavObject root, Bentley.RalmeNo.ResourceManager.IStringLocalizer stringLocalizer)
            {
            // Root nodes are ignored when the Geometry command is unavailable.
            if (CommandFilter.CommandAvailable(GEOMETRY_TREE))
                {
                TreeManager.Instance.RegisterRoot(root, stringLocalizer);
                }
            }

        public IList<RootNavObject> GetAllRootNodes()
            {
            return TreeManager.Instance.GetAllRootNodes();
            }

        public RootNavObject GetRoot(string rootName)
            {
            return TreeManager.Instance.GetRoot(rootName);
            }

        public void RegisterFriendProvider(FriendProvider friendProvider)
            {
            FriendsManager.GetInstance().RegisterFriendProvider(friendProvider);
            }

        public void RegisterPreviewWindow(IPreviewWindow previewWindow)
            {
            m_previewWindow = previewWindow;
            }

        public void Preview(IPreviewable previewableObject)
            {
            // Silently does nothing until RegisterPreviewWindow has supplied a window.
            if (null != m_previewWindow)
                {
                m_previewWindow.DrawPreview(previewableObject);
                }
            }

        private void RefreshPreview()
            {
            // Called after persisted property edits so the preview reflects the change.
            if (null != m_previewWindow)
                {
                m_previewWindow.RefreshPreview();
                }
            }


        /// <summary>
        /// Returns the object handler for obj
        /// </summary>
        /// <param name="obj"> object to get handler for </param>
        /// <returns>object handler which handles the object passed in</returns>
        public ObjectHandler GetHandler(object obj)
            {
            ObjectHandler handler = GetObjectHandler(obj);

            return handler;
            }

        /// <summary>
        /// Sets the alternate ObjectKeySpace. An ObjectKeySpace provides a mapping between an ObjectKey and an object. ObjectKey and object are two different representations of a given model object. 
        /// The ObjectKey version of the object must be stored in an external tree, because Civil Trees require a string representation of the model object. 
        /// </summary>
        /// <param name="objectKeySpace">The alternate ObjectKeySpace</param>
        public void RegisterAlternateObjectKeySpace(ObjectKeySpace objectKeySpace)
            {
            // Spaces are appended, so a new space is asked only after every earlier one has
            // returned null for a key or object.
            if (objectKeySpace == null)
                {
                throw new ArgumentNullException("objectKeySpace");
                }
            if (m_objectKeySpaces == null)
                {
                m_objectKeySpaces = new List<ObjectKeySpace>();
                }
            m_objectKeySpaces.Add(objectKeySpace);
            }

        void IHandlerDispatcher.Draw(ObjectKey key, Bentley.RalmeNo.Graphics.IViewContext viewContext)
            {
            // Passing false means an exception is reported without clearing the active object
            // space.
            ManagedVoidCallBack (() =>
                {
                // Object-space keys are skipped after invalidation. Other keys, such as Type keys,
                // can still draw because they resolve through key spaces.
                if (key.IsObjectSpaceKey && ObjectSpaceDisposed)
                    {
                    return;
                    }
                IObjectSpace objectSpace = m_objectSpaceForDraw;
                if (null != m_objectSpaceForDynamics)
                    {
                    // If we are drawing transients, use this ObjectSpace instead of the above. 
                    // It contains only the transient instances, plus the instances that the transients are related to.
                    objectSpace = m_objectSpaceForDynamics;
                    }

                // Non-object-space keys ignore the space here and resolve through the registered
                // key spaces.
                object obj = GetObjectFromObjectKey(objectSpace, key);
                if (obj == null)
                    {
                    return;
                    }

                DrawFromObject(obj, viewContext);
                }, false);
            }

        bool IHandlerDispatcher.DrawCut(ObjectKey key, Bentley.RalmeNo.Graphics.ICutPlane cutPlane, Bentley.RalmeNo.Graphics.IViewContext viewContext)
            {
            // Same resolution as Draw, but failures and missing objects report false so the caller
            // knows nothing was cut.
            return ManagedBoolCallBack (() =>
                {
                if (key.IsObjectSpaceKey && ObjectSpaceDisposed)
                    {
                    return false;
                    }

                IObjectSpace objectSpace = m_objectSpaceForDraw;
                if (null != m_objectSpaceForDynamics)
                    {
                    // If we are drawing transients, use this ObjectSpace instead of the above. 
                    // It contains only the transient instances, plus the instances that the transients are related to.
                    objectSpace = m_objectSpaceForDynamics;
                    }

                object obj = GetObjectFromObjectKey(objectSpace, key);
                if (obj == null)
                    {
                    return false;
                    }

                return DrawCutFromObject(obj, cutPlane, viewContext);
                }, false);
            }

        public void DrawFromObject(object obj, Bentley.RalmeNo.Graphics.IViewContext viewContext)
            {
            // GetDrawHandler returns null when the handler's command is unavailable, so such
            // objects draw nothing.
            IDrawHandler handler = GetDrawHandler(obj);
            if (handler == null)
                {
                return;
                }

            handler.Draw(obj, viewContext);
            }

        public bool DrawCutFromObject(object obj, Bentley.RalmeNo.Graphics.ICutPlane cutPlane, Bentley.RalmeNo.Graphics.IViewContext viewContext)
            {
            IDrawCutHandler handler = GetDrawCutHandler(obj);
            if (handler == null)
                {
                return false;
                }

            return handler.DrawCut(obj, cutPlane, viewContext);
            }

        public bool GetDisplayInfoFromObject(object obj, Bentley.RalmeNo.Graphics.IDisplayInfo displayInfo)
            {
            // Reports false either when no draw handler applies or when the handler itself
            // declines.
            IDrawHandler handler = GetDrawHandler(obj);
            if (handler == null)
                {
                return false;
                }
            return handler.GetDisplayInfo(obj, displayInfo);
            }

        public bool HasDisplayInfo(object obj)
            {
            // Checks only that a draw handler exists; the handler is not asked for any display
            // info.
            IDrawHandler handler = GetDrawHandler(obj);
            if (handler == null)
                {
                return false;
                }
            return true;
            }

        public string GetDescriptionFromObject(object obj, int desiredLength)
            {
            return GetDescriptionFromObject(obj, desiredLength, true);
            }

        private string GetDescriptionFromObject(object obj, int desiredLength, bool handleException)
            {
            // Null means no display handler applies. String.Empty is the value returned when the
            // handler throws.
            return ManagedCallBack(() =>
                {
                IDisplayHandler handler = GetDisplayHandler(obj);
                if (handler == null)
                    {
                    return null;
                    }

                return handler.GetDescription(obj, desiredLength);
                }, String.Empty);
            }

        public string GetPathDescriptionFromObject(object obj, Bentley.RalmeNo.CadSystem.IDisplayPath path)
            {
            return GetPathDescriptionFromObject(obj, path, true);
            }

        private string GetPathDescriptionFromObject(object obj, Bentley.RalmeNo.CadSystem.IDisplayPath path, bool handleException)
            {
            // Unlike the plain description, an exception here also clears every object in the
            // active space, because clearObjectSpace is true.
            return ManagedCallBack(() =>
                {
                IDisplayHandler handler = GetDisplayHandler(obj);
                if (handler == null)
                    {
                    return null;
                    }

                return handler.GetPathDescription(obj, path);
                }
            , String.Empty, true);
            }

        CommandHandler IHandlerDispatcher.GetCommandHandler(Type handlerType, ObjectKey key)
            {
            // The object is resolved in a fresh isolated copy of the active space, and that same
            // copy is handed to the command handler, so the command works apart from the shared
            // space. The provider itself is looked up through m_objectSpace.
            return ManagedCallBack(() =>
                {
                if (key.IsObjectSpaceKey && ObjectSpaceDisposed)
                    {
                    return null;
                    }
                if (key.IsObjectSpaceKey && m_objectSpace == null)
                    {
                    return null;
                    }

                IObjectSpace objectSpace = m_objectSpace.GetIsolated();
                object obj = GetObjectFromObjectKey(objectSpace, key);
                if (obj == null)
                    {
                    return null;
                    }
                CommandHandlerProvider commandHandlerProvider = GetCommandHandlerProviderFromObjectKey(key);
                if (commandHandlerProvider == null)
                    {
                    return null;
                    }

                return commandHandlerProvider.GetCommandHandler(handlerType, obj, objectSpace);
                }, null, true);
            }

        /// <summary>
        /// A null key returns null without an exception. The object is resolved in the active
        /// space, not in the draw copy.
        /// </summary>
        string IHandlerDispatcher.GetDescription(ObjectKey key, int desiredLength)
            {
            return ManagedCallBack (() =>
                {
                if (key == null)
                    {
                    return null;
                    }

                object obj = GetObjectFromObjectKey (m_objectSpace, key);
                if (obj == null)
                    {
                    return null;
                    }

                return GetDescriptionFromObject (obj, desiredLength, false);
                }, String.Empty);
            }
        
        string IHandlerDispatcher.GetPathDescription(ObjectKey key, Bentley.RalmeNo.CadSystem.IDisplayPath path)
            {
            return ManagedCallBack(() =>
                {
                // Resolves through the active space; the private overload then picks the display
                // handler.
                object obj = GetObjectFromObjectKey (m_objectSpace, key);
                if (obj == null)
                    {
                    return null;
                    }

                return GetPathDescriptionFromObject(obj, path, false);
                }, String.Empty);
            }

        ECInstanceList IHandlerDispatcher.GetPropertiesForPropertyPane(ObjectKey ecKey, bool includeMSPropertes)
            {
            return ManagedCallBack(() =>
                {
                // The empty list returned while presentation properties are disabled is the same
                // value the wrapper returns on an exception.
                return m_disablePresentationProperties ? new ECInstanceList() : GetPropertiesForPropertyPane(ecKey, includeMSPropertes);
                }, new ECInstanceList());
            }

        ECInstanceList IHandlerDispatcher.GetPublishedPresentationProperties(ObjectKey ecKey)
            {
            return ManagedCallBack(() =>
                {
                // Returns null unless publishing has been announced, and an empty list when an
                // exception is caught.
                return GetPublishedPresentationProperties(ecKey);
                }, new ECInstanceList());
            }

        bool IHandlerDispatcher.IncludeInIModel(ObjectKey ecKey)
            {
            return IncludeInIModel(ecKey);
            }

        /// <summary>
        /// Builds the published copy of the base schema once, with the class flag filter on, so
        /// classes flagged true in m_classesNotPublish are left out. The base schema is named
        /// "CivilSchema", so the result starts with "CivilSchema_Published", followed by one
        /// published copy per entry of PublishedSchemas.
        /// </summary>
        public List<IECSchema> GetPublishedPresentationSchemas()
            {
            if (null == m_publishedPresentationSchema)
                {
                m_publishingClassFlagFilter = true;
                m_publishedPresentationSchema = CreatePublishedPresentationSchema(m_schema);
                m_publishingClassFlagFilter = false;
                }

            // The bulk fill runs only while the cache is empty. Once any entry exists, schemas
            // added later reach the cache only through AddSchemaToPublishedSchema.
            if (null == m_additionalPublishedPresentationSchema || m_additionalPublishedPresentationSchema.Count == 0)
                {
                foreach (IECSchema schema in PublishedSchemas.Values)
                    {
                    IECSchema presentationSchema = CreatePublishedPresentationSchema(schema);
                    m_additionalPublishedPresentationSchema[presentationSchema.Name] = presentationSchema;
                    }
                }
            List<IECSchema> ret = new List<IECSchema>() { m_publishedPresentationSchema };
            ret.AddRange(m_additionalPublishedPresentationSchema.Values);
            return ret;
            }

        /// <summary>
        /// Copies each property pane instance into a same-named class of a published schema, so the
        /// values can be written out in published form. Returns null unless
        /// AnnouncePublishing(true) was called. The object for formatting flags is resolved from
        /// m_propertiesObjectSpace.
        /// </summary>
        public ECInstanceList GetPublishedPresentationProperties(ObjectKey ecKey)
            {
            ECInstanceList publishedList = new ECInstanceList();
            if (m_isPublishing)
                {
                ECInstanceList propertiesList = GetPropertiesForPropertyPane(ecKey, true);
                IObjectSpace objectSpace = m_propertiesObjectSpace;
                object obj = GetObjectFromObjectKey(objectSpace, ecKey);
                if (null == m_publishedPresentationSchema)
                    {
                    m_publishedPresentationSchema = CreatePublishedPresentationSchema(m_schema);
                    }

                if (null == m_additionalPublishedPresentationSchema || m_additionalPublishedPresentationSchema.Count == 0)
                    {
                    foreach (IECSchema schema in PublishedSchemas.Values)
                        {
                        IECSchema presentationSchema = CreatePublishedPresentationSchema(schema);
                        m_additionalPublishedPresentationSchema[presentationSchema.Name] = presentationSchema;
                        }
                    }

                // AddToPublishedPresentationSchema adds this class to every schema it builds, so
                // it is normally found rather than created here.
                IECClass customAttributeCls = GetCustomAttributeClass(m_publishedPresentationSchema);
                Dictionary<string, IECInstance> instancesByClass = new Dictionary<string, IECInstance>();
                foreach (IECInstance ecInstance in propertiesList)
                    {
                    // Classes are matched by name: the base published schema is tried first, then
                    // the additional published schemas in turn.
                    IECClass cls = m_publishedPresentationSchema.GetClass(ecInstance.ClassDefinition.Name);
                    if (null != cls) // Publish all the instances that use classes inside Civil presentation schemas
                        {
                        IECInstance pubInstance = cls.CreateInstance();
                        publishedList.Add(pubInstance);
                        CopyPropertyValues(pubInstance, ecInstance);
                        CopyFormattingFlag(pubInstance, ecInstance, customAttributeCls, obj);
                        // Keeping the source instance id lets each published instance line up with
                        // the instance it was copied from.
                        pubInstance.InstanceId = ecInstance.InstanceId;

                        // Only the first published instance per class name is recorded;
                        // ConcatenateClasses merges filtered-out classes into these.
                        if (!instancesByClass.ContainsKey(ecInstance.ClassDefinition.Name))
                            {
                            instancesByClass.Add(ecInstance.ClassDefinition.Name, pubInstance);
                            }
                        }
                    else
                        {
                        foreach (IECSchema schema in m_additionalPublishedPresentationSchema.Values)
                            {
                            IECClass additionalClass = schema.GetClass(ecInstance.ClassDefinition.Name);
                            if (null != additionalClass)
                                {
                                IECInstance pubInstance = additionalClass.CreateInstance();
                                publishedList.Add(pubInstance);
                                CopyPropertyValues(pubInstance, ecInstance);
                                CopyFormattingFlag(pubInstance, ecInstance, customAttributeCls, obj);
                                pubInstance.InstanceId = ecInstance.InstanceId;
                                // A repeated class is still published but not recorded again, so
                                // the first instance of that class stays the merge target.
                                if (instancesByClass.ContainsKey(ecInstance.ClassDefinition.Name))
                                    {
                                    break;
                                    }
                                instancesByClass.Add(ecInstance.ClassDefinition.Name, pubInstance);
                                break;
                                }
                            }
                        }
                    }
                publishedList = ConcatenateClasses(publishedList, instancesByClass);
                return publishedList;
                }
            return null;
            }

        private ECInstanceList ConcatenateClasses(ECInstanceList publishedlist, Dictionary<string, IECInstance> instancesByClass)
            {
            // Instances of classes mapped in m_concatenatedClasses are dropped once their values
            // have moved into the replacement class's published instance. For example, with F
            // mapped to R, an F instance with Length 5 and an R instance with Length null leave R
            // with Length 5 and no F instance. If no R instance was published, the F instance is
            // kept as is.
            ECInstanceList concatenatedList = new ECInstanceList();
            foreach (IECInstance instance in publishedlist)
                {
                if (!m_concatenatedClasses.ContainsKey(instance.ClassDefinition.Name))
                    {
                    concatenatedList.Add(instance);
                    }
                else
                    {
                    if (instancesByClass.ContainsKey(m_concatenatedClasses[instance.ClassDefinition.Name]))
                        {
                        IECInstance replacementInstance = instancesByClass[m_concatenatedClasses[instance.ClassDefinition.Name]];
                        foreach (var propertyValue in instance)
                            {
                            IECPropertyValue ecPropertyValue = propertyValue;
                            // Only non-null values move, and only into properties of the
                            // replacement that are still null, so values the replacement already
                            // has are never overwritten.
                            if (!ecPropertyValue.IsNull && replacementInstance.ClassDefinition.Contains(ecPropertyValue.AccessString) && replacementInstance[ecPropertyValue.AccessString].IsNull)
                                {
                                replacementInstance[ecPropertyValue.AccessString].NativeValue = ecPropertyValue.NativeValue;
                                }
                            }
                        }
                    else
                        {
                        concatenatedList.Add(instance);
                        }
                    }
                }
            return concatenatedList;
            }

        public void ConcatenateClasses(IECClass filteredOutClass, IECClass replacementClass)
            {
            // The first mapping registered for a class name wins; later calls for the same
            // filtered-out class are ignored.
            if (!m_concatenatedClasses.ContainsKey(filteredOutClass.Name))
                {
                m_concatenatedClasses.Add(filteredOutClass.Name, replacementClass.Name);
                }
            }

        public bool IncludeInIModel(ObjectKey ecKey)
            {
            // The properties space takes priority. With neither space set, the answer is false.
            if (null != m_propertiesObjectSpace)
                {
                return IncludeInIModel(m_propertiesObjectSpace, ecKey);
                }
            return (null != m_objectSpace) && IncludeInIModel(m_objectSpace, ecKey);
            }

        private bool AddedPresentationSchemas
            {
            // Set by WritePresentationSchema. After that, schemas added by
            // AddSchemaToPresentationSchema are registered with the handler provider at once
            // rather than waiting for the next write.
            get;
            set;
            }

        public void AddSchemaToPresentationSchema(IECSchema schema)
            {
            Logger.Log(Bentley.Logging.SEVERITY.LOG_DEBUG, "AddSchemaToPresentationSchema {0}", schema.Name);
            ECHelpers.SetBentleySchemaCustomAttributes(schema, false, false);
            // Re-adding a name replaces the previous schema of that name.
            PresentationSchemas[schema.Name] = schema;
            
            if (AddedPresentationSchemas)
                {
                HandlerProvider.RegisterPresentationSchema(schema);
                }
            }

        private bool AddedPublishedSchemas
            {
            // Set by WritePublishedPresentationSchema. After that, AddSchemaToPublishedSchema also
            // builds and registers the published copy at once.
            get;
            set;
            }
        public void AddSchemaToPublishedSchema(IECSchema schema)
            {
            Logger.Log(Bentley.Logging.SEVERITY.LOG_DEBUG, "AddSchemaToPublishedSchema {0}", schema.Name);
            ECHelpers.SetBentleySchemaCustomAttributes(schema, false, true);
            PublishedSchemas[schema.Name] = schema;
            if (AddedPublishedSchemas)
                {
                // The published copy is cached under its own "_Published" name, so
                // GetPublishedPresentationProperties can match classes in it.
                IECSchema presentationSchema = CreatePublishedPresentationSchema(schema);
                m_additionalPublishedPresentationSchema[presentationSchema.Name] = presentationSchema;
                HandlerProvider.RegisterPublishedSchema(presentationSchema);
                }
            }

        public ECInstanceList GetPropertiesForPropertyPane(ObjectKey ecKey, bool includeMSProperties)
            {
            // Looks in m_propertiesObjectSpace first, then in the active space, and returns an
            // empty list when neither is set.
            ECInstanceList list = null;
            if (m_propertiesObjectSpace != null)
                {
                list =  GetPropertiesForPropertyPane(ecKey, m_propertiesObjectSpace, includeMSProperties);
                }
            else if (m_objectSpace != null)
                {
                list =  GetPropertiesForPropertyPane(ecKey, m_objectSpace, includeMSProperties);
                }
            else
                {
                list = new ECInstanceList();
                }
            return list;
            }

        internal ECInstanceList GetPropertiesForPropertyPane(ObjectKey ecKey, IObjectSpace objectSpace, bool includeMSProperties)
            {
            // Regular provider instances and friend instances come first, followed by the MS
            // provider instances for the same object.
            ECInstanceList ecInstanceList = GetProperties(objectSpace, ecKey);
            if(null == ecInstanceList)
                {
                ecInstanceList = GetCivilMSProperties(ecKey, objectSpace);
                }
            else
                {
                ecInstanceList.AddRange(GetCivilMSProperties(ecKey, objectSpace));
                }

            foreach(IECInstance instance in ecInstanceList)
                {
                PresentationLightweightInstanceBase presentationInstance = instance as PresentationLightweightInstanceBase;
                if(null != presentationInstance)
                    {
                    // Marks every presentation instance in the result as having no related
                    // instances.
                    presentationInstance.SetAsNoRelatedInstances();
                    }
                }
            return ecInstanceList;
            }

        #region Copying property values
        /// <summary>
        /// Copies one value into a target value that may have a different type. Primitives are
        /// copied directly, except that non-string sources going into a string target are formatted
        /// with the property's type converter. Arrays are copied element by element, entry-handle
        /// values supply their double or Ratio value, option values are converted to and from
        /// integers, and structs are copied member by member.
        /// </summary>
        internal static void CopyPropertyValue(IECPropertyValue v, IECPropertyValue t)
            {
            if (v.IsPrimitive && t.IsPrimitive)
                {
                object source = v.NativeValue;
                // Only a string target with a non-string source needs conversion. A source that is
                // already a string, or a non-string target, is assigned as is.
                if (t.Type == ECObjects.StringType && !(source is string))
                    {
                    TypeConverter converter = ECPropertyPane.GetTypeConverterInstance(v.Property);
                    BaseECTypeConverter bInst = converter as BaseECTypeConverter;
                    if (null != bInst)
                        {
                        t.NativeValue = bInst.ConvertToString(v, null, 0, System.Globalization.CultureInfo.CurrentCulture, v.NativeValue);
                        }
                    else
                        {
                        ECCustomFormatTypeConverter ccrCF = converter as ECCustomFormatTypeConverter;
                        if (null != ccrCF)
                            {
                            t.NativeValue = ccrCF.ConvertToString(v, null, 0, System.Globalization.CultureInfo.CurrentCulture, source);
                            return;
                            }
                        else if (null != converter)
                            {
                            t.NativeValue = converter.ConvertToString(source);
                            }
                        }
                    }
                else
                    {
                    t.NativeValue = v.NativeValue;
                    }
                }
            else if (v.IsArray)
                {
                IECArrayValue vArray = (IECArrayValue)v;
                IECArrayValue tArray = (IECArrayValue)t;
                bool addVal = false;
                // If the element counts differ, the target is cleared and rebuilt. For example, a
                // 3-element source into a 2-element target clears the target and adds 3 new
                // elements. With equal counts the existing elements are overwritten in place by
                // ArrayIndex.
                if (tArray.Count != vArray.Count)
                    {
                    tArray.Clear();
                    addVal = true;
                    }
                foreach (IECPropertyValue iV in vArray.ContainedValues)
                    {
                    IECPropertyValue iT;
                    if (addVal)
                        {
                        iT = tArray.Add();
                        }
                    else
                        {
                        iT = tArray[iV.ArrayIndex];
                        }

                    CopyPropertyValue(iV, iT);
                    }
                }
            else
                {
                IEntryHandle<object> entryHandle = v.NativeValue as IEntryHandle<object>;
                IValueProvider<double> dValueProvider;
                IValueProvider<Ratio> rValueProvider;

                // An entry handle whose entry supplies a double or Ratio is handled here, and the
                // return below skips all the later cases.
                if (null != entryHandle)
                    {
                    dValueProvider = entryHandle.Entry as IValueProvider<double>;
                    rValueProvider = entryHandle.Entry as IValueProvider<Ratio>;
                    if (dValueProvider != null || rValueProvider != null)
                        {
                        IECPrimitiveType prType;
                        Instance.MapTypeConverter (null, v.Property, out prType);
                        // The property's primitive type is compared by runtime type. A string
                        // mapping means the value is formatted as text rather than copied as a
                        // number.
                        if (prType.GetType ().Equals (ECObjects.StringType.GetType()))
                            {
                            BaseECTypeConverter bInst = ECPropertyPane.GetTypeConverterInstance(v.Property) as BaseECTypeConverter;
                            if (null != bInst)
                                {
                                t.NativeValue = (bInst.ConvertToString(v, null, 0, System.Globalization.CultureInfo.CurrentCulture, v.NativeValue));
                                }
                            }
                        else
                            {
                            if (dValueProvider != null)
                                {
                                t.NativeValue = dValueProvider.Value;
                                }
                            else if (rValueProvider != null)
                                {
                                // A Ratio is stored as its decimal ratio.
                                t.NativeValue = rValueProvider.Value.DecimalRatio;
                                }
                            }
                        return;
                        }
                    }

                // Option values move as plain integers: an option source becomes its IntValue, and
                // an option target wraps an integer source in a new handle.
                if (v.Type is LightweightOptionType)
                    {
                    t.NativeValue = ((OptionEntryHandle)v.NativeValue).IntValue;
                    }
                else if (t.Type is LightweightOptionType)
                    {
                    t.NativeValue = new OptionEntryHandle ((int) v.NativeValue, false);
                    }
                else
                    {
                    IECStructValue structVal = v as IECStructValue;
                    if (null != structVal)
                        {
                        IECStructValue tStructVal = t as IECStructValue;
                        if (null != tStructVal)
                            {
                            foreach (IECPropertyValue p in structVal)
                                {
                                // Struct members are matched by property name. Nested struct
                                // members recurse and every other member is assigned directly.
                                IECPropertyValue tProp = tStructVal[p.Property.Name];
                                IECStructValue tStruct = tProp as IECStructValue;
                                if (null != tStruct)
                                    {
                                    CopyPropertyValue(p, tStruct);
                                    }
                                else
                                    {
                                    tProp.NativeValue = p.NativeValue;
                                    }
                                }
                            }
                        else
                            {
                            object importantValue = v.NativeValue;
                            // Needs a non-null current target value to learn the expected runtime
                            // type. The provider's value is copied only when it has exactly that
                            // type, and the target is left unchanged otherwise.
                            if (importantValue != null && t.NativeValue != null)
                                {
                                IValueProvider valueProvider = importantValue as IValueProvider;
                                if (null != valueProvider)
                                    {
                                    object valueAsObject = valueProvider.ValueAsObject;
                                    if (valueAsObject.GetType().Equals(t.NativeValue.GetType()))
                                        {
                                        t.NativeValue = valueAsObject;
                                        }
                                    }
                                }
                            }
                        }
                    else
                        {
                        t.NativeValue = v.NativeValue;
                        }
                    }
                }
            }

        internal static void CopyPropertyValues(IECInstance target, IECInstance source)
            {
            // Null source values are skipped, so they never clear a target value. Properties the
            // target class does not define are ignored.
            foreach (IECPropertyValue v in source)
                {
                if(!v.IsNull && null != v.NativeValue)
                    {
                    IECPropertyValue t = null;
                    if (null != target.ClassDefinition.FindProperty(v.AccessString))
                        {
                        t = target[v.AccessString];
                        }
                    if (null != t)
                        {
                        CopyPropertyValue (v, t);
                        }
                    }
                }
            }

        /// <summary>
        /// For each target property whose own CIFCustomAttribute says Station (5) or DistanceAlong
        /// (2), stores the source value's format flags in the target's ExtendedData under the
        /// access string, plus the domain object under ASSOCIATEDCIFOBJECT. A PropertyType of 4
        /// (Distance), for example, is skipped. Each key is written only once per target.
        /// </summary>
        internal static void CopyFormattingFlag(IECInstance target, IECInstance source, IECClass customAttributeCls, object obj)
            {
            // Without the attribute class, no formatting flags are copied.
            if (null == customAttributeCls)
                {
                return;
                }
            foreach (IECPropertyValue v in source)
                {
                IECPropertyValue t = null;
                if (null != target.ClassDefinition.FindProperty(v.AccessString))
                    {
                    t = target[v.AccessString];
                    }
                if (t != null)
                    {
                    LightweightFreezableValue lwFreezable = v as LightweightFreezableValue;
                    if (null != lwFreezable)
                        {
                        // Only attributes set directly on the target property count; inherited
                        // ones are not consulted.
                        IECInstance ecCustomAttributeInstance = t.Property.GetLocalCustomAttributes(customAttributeCls);
                        if (null != ecCustomAttributeInstance && !ecCustomAttributeInstance[s_CustomTypeAttributePropertyName].IsNull)
                            {
                            if (ecCustomAttributeInstance[s_CustomTypeAttributePropertyName].IntValue == (int)CustomPropertyTypes.Station || ecCustomAttributeInstance[s_CustomTypeAttributePropertyName].IntValue == (int)CustomPropertyTypes.DistanceAlong)
                                {
                                IFormatFlagsProvider useFormatting = lwFreezable;
                                if (useFormatting != null)
                                    {
                                    if (!target.ExtendedData.ContainsKey(v.AccessString))
                                        {
                                        target.ExtendedDataValueSetter.Add(v.AccessString, useFormatting.FormatFlags);
                                        }
                                    if (obj != null && !target.ExtendedData.ContainsKey(ASSOCIATEDCIFOBJECT))
                                        {
                                        target.ExtendedDataValueSetter.Add(ASSOCIATEDCIFOBJECT, obj);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }


        private IECSchema CreatePublishedPresentationSchema(IECSchema presentationSchema)
            {
            // Every call builds a brand-new schema named after the source with "_Published"
            // appended, keeping the source's version and namespace prefix.
            m_creatingSchema = new ECSchema(presentationSchema.Name + "_Published", presentationSchema.VersionMajor, presentationSchema.VersionMinor, presentationSchema.NamespacePrefix);
            return AddToPublishedPresentationSchema(presentationSchema, m_creatingSchema);
            }

        private IECClass GetCustomAttributeClass(IECSchema publishedSchema)
            {
            // Returns the class already in the schema if present. Otherwise it creates a new class
            // that is not yet part of any schema, and the caller must add it.
            IECClass customAttributeCls = publishedSchema[s_CustomTypeAttributeClassName];
            if (null != customAttributeCls)
                {
                return customAttributeCls;
                }
            customAttributeCls = new ECClass(s_CustomTypeAttributeClassName, false) { IsCustomAttribute = true, IsDomainClass=false };
            customAttributeCls.AddProperty(s_CustomTypeAttributePropertyName, ECObjects.IntegerType);
            customAttributeCls.AddProperty(QUANTITYTYPEATTRIBUTEPROPERTYNAME, ECObjects.IntegerType);
            customAttributeCls.AddProperty(FEATURETYPEATTRIBUTEPROPERTYNAME, ECObjects.IntegerType);
            return customAttributeCls;
            }

        /// <summary>
        /// Copies one class into the published schema, converting property types to heavyweight
        /// primitives and carrying over selected attributes, categories and hidden state. It
        /// recurses for base classes and for same-schema attribute classes.
        /// </summary>
        private void AddClassToPublishedPresentationSchema (IECSchema publishedSchema, IECClass pcls)
            {
            // Classes flagged true are left out only while m_publishingClassFlagFilter is set.
            if (m_publishingClassFlagFilter && m_classesNotPublish.ContainsKey(pcls.Name) && m_classesNotPublish[pcls.Name])
                {
                return;
                }

            // Skipping classes that already exist is what ends the recursion for shared base
            // classes and repeated attribute classes.
            if (null == publishedSchema[pcls.Name])
                {
                IECClass newParent;
                if(pcls.HasBaseClasses)
                    {
                    // GetBaseClass copies the first base class into the published schema before
                    // this class is created, so the parent is already there.
                    newParent = new ECClass(pcls.Name, GetBaseClass(pcls, publishedSchema), pcls.IsStruct);
                    }
                else
                    {
                    newParent = new ECClass(pcls.Name, pcls.IsStruct);
                    }

                if (pcls.IsDisplayLabelDefined)
                    {
                    newParent.DisplayLabel = pcls.DisplayLabel;
                    }

                if (pcls.GetDontShowNullProperties())
                    {
                    newParent.SetDontShowNullProperties();
                    }
                newParent.IsCustomAttribute = pcls.IsCustomAttribute;
                newParent.IsDomainClass = pcls.IsDomainClass;
                foreach (IECProperty p in pcls.Properties(true))
                    {
                    LightweightProperty lwP = p as LightweightProperty;
                    IECProperty propNew = null;
                    // Lightweight types that can become heavyweight use the primitive type chosen
                    // by MapTypeConverter.
                    if (null != lwP && lwP.Type is IECTypeToHeavyweight)
                        {
                        IECPrimitiveType prType;
                        MapTypeConverter (null, lwP, out prType);
                        propNew = newParent.AddProperty(lwP.Name, prType);
                        }
                    else
                        {
                        // Standard primitive types are recognised by their runtime type name and
                        // kept as they are. Lightweight types map to their heavyweight
                        // equivalents, and options become integers. Any other type leaves propNew
                        // null, so the property is not published.
                        string pType = p.Type.GetType().Name;
                        if (pType.Equals(ECObjects.DateTimeType.GetType().Name) || pType.Equals(ECObjects.BinaryType.GetType().Name) ||
                            pType.Equals(ECObjects.DoubleType.GetType().Name) || pType.Equals(ECObjects.IntegerType.GetType().Name) ||
                            pType.Equals(ECObjects.LongType.GetType().Name) || pType.Equals(ECObjects.Point2dType.GetType().Name) ||
                            pType.Equals(ECObjects.PointType.GetType().Name) || pType.Equals(ECObjects.BooleanType.GetType().Name) ||
                            pType.Equals(ECObjects.StringType.GetType().Name))
                            {
                            propNew = newParent.AddProperty(p.Name, p.Type);
                            }
                        else if (p.Type is LightweightStringType)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.StringType);
                            }
                        else if (p.Type is LightweightBinaryType)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.BinaryType);
                            }
                        else if (p.Type is LightweightBooleanType)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.BooleanType);
                            }
                        else if (p.Type is LightweightDateTimeType)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.DateTimeType);
                            }
                        else if (p.Type is LightweightDoubleType)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.DoubleType);
                            }
                        else if (p.Type is LightweightDPoint2dType)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.Point2dType);
                            }
                        else if (p.Type is LightweightDPoint3dType)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.PointType);
                            }
                        else if (p.Type is LightweightInt32Type)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.IntegerType);
                            }
                        else if (p.Type is LightweightInt64Type)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.LongType);
                            }
                        else if (p.Type is LightweightOptionType)
                            {
                            propNew = newParent.AddProperty(p.Name, ECObjects.IntegerType);
                            }
                        }
                    // Add relevant custom attributes from the old schema
                    string[] classes = new string[] { "StandardValues", "BooleanDisplay", "HaestadUnitSpecification", "UnitSpecification", "HaestadDomainInformation" };

                    if (propNew != null)
                    {
                        // For each of these attribute names, a property-level attribute wins over
                        // a class-level one. The winner is attached to the new property or to the
                        // new class according to where it was found.
                        foreach (string cls in classes)
                        {
                            IECInstance customAttributeInstance = p.GetCustomAttributes(cls);
                            IECInstance ecClsCustom = pcls.GetCustomAttributes(cls);
                            if (customAttributeInstance != null || ecClsCustom != null)
                            {
                                IECInstance ecCustomAttributeInstance = customAttributeInstance  != null ? customAttributeInstance : ecClsCustom;
                                // Attributes whose class belongs to the source class's own schema
                                // are rebuilt inside the published schema, so the published schema
                                // does not refer back to the source schema's classes. Attributes
                                // from other schemas are reused directly.
                                if (ecCustomAttributeInstance.ClassDefinition.Schema.FullName.Equals(pcls.Schema.FullName))
                                {
                                    AddClassToPublishedPresentationSchema(publishedSchema, ecCustomAttributeInstance.ClassDefinition);
                                    IECInstance newInstance = publishedSchema[ecCustomAttributeInstance.ClassDefinition.Name].CreateInstance();
                                    CopyPropertyValues(newInstance, ecCustomAttributeInstance);
                                    ecCustomAttributeInstance = newInstance;
                                }
                                if (customAttributeInstance != null)
                                {
                                    propNew.SetCustomAttribute(ecCustomAttributeInstance);
                                }
                                else
                                {
                                    newParent.SetCustomAttribute(ecCustomAttributeInstance);
                                }
                            }
                        }
                        // If the property's type converter implements IStandardValuesTranslator, a
                        // new instance is created with a parameterless constructor and translates
                        // the new property's values. Any exception, including a missing
                        // constructor, is ignored.
                        Type typeConverter = ECPropertyPane.GetTypeConverter(p);
                        if (typeConverter != null)
                        {
                            if (typeConverter.GetInterfaces().Any(i => i == typeof(IStandardValuesTranslator)))
                            {
                            System.Reflection.ConstructorInfo ci = typeConverter.GetConstructor(new Type[] { });
                            try
                                {
                                IStandardValuesTranslator ecValuesTranslator = ci.Invoke(new object[] { }) as IStandardValuesTranslator;
                                if (ecValuesTranslator != null)
                                    {
                                    ecValuesTranslator.TranslateToStandardValues(propNew);
                                    }
                                }
                            catch(Exception)
                                {
                                }
                            }
                        }


                    // Copy the standard display label and description from the old property to the new property.
                        propNew.DisplayLabel = p.DisplayLabel;
                        // Description is carried over together with the display label copied just
                        // above.
                        propNew.Description = p.Description;

                        // Copy the 'hidden' attribute from the old property to the new property.
                        ECPropertyPane.CopyHiddenAttribute(propNew, p);

                        //Get Category
                        string category;
                        int catPriority;
                        bool isExpanded;
                        // A property with a category keeps its category and priority. A property
                        // without one is hidden in the published schema.
                        string categoryKey = ECPropertyPane.GetCategoryInformation(out category, out catPriority, out isExpanded, p, p.ClassDefinition);
                        if (categoryKey != null && p.ClassDefinition != null)
                        {
                            IECInstance instance = ECPropertyPane.CreateCategory(categoryKey, category, categoryKey, catPriority);
                            ECPropertyPane.SetCategory(propNew, instance);
                            ECPropertyPane.SetPriority(propNew, p.GetPropertyPriority());
                        }
                        else
                        {
                            ECPropertyPane.HideProperty(propNew);
                        }
                    
                    // If either property has a hiddent attribute, hide the new property.
                        if (null != propNew.GetCustomAttributes("CivilHideProperty") || p.IsHidden())
                        {
                            // The CivilHideProperty attribute on the new property, or a hidden
                            // source property, hides it whatever its category.
                            ECPropertyPane.HideProperty(propNew);
                        }

                        IECPrimitiveType mappedType;
                        MapTypeConverter(propNew, p, out mappedType);
                    }
                    }
                // The class is added only after all its properties exist.
                publishedSchema.AddClass(newParent);
                }
            }

        private IECSchema AddToPublishedPresentationSchema(IECSchema presentationSchema, IECSchema publishedSchema)
            {
            // Adding the custom attribute class first is what lets GetCustomAttributeClass find it
            // in any schema built here.
            publishedSchema.AddClass(GetCustomAttributeClass(publishedSchema));
            foreach (IECClass cls in presentationSchema)
                {
                AddClassToPublishedPresentationSchema(publishedSchema, cls);
                }
            // Clears the working reference once the schema is complete.
            m_creatingSchema = null;
            return publishedSchema;
            }

        private IECClass GetBaseClass(IECClass pcls, IECSchema publishedSchema)
            {
            // Only the first base class is carried over; any further base classes are dropped from
            // the published copy.
            if (pcls.BaseClasses.Count() > 0)
                {
                IECClass parentClass = pcls.BaseClasses[0];
                AddClassToPublishedPresentationSchema(publishedSchema, parentClass);
                return publishedSchema.GetClass(parentClass.Name);
                }
            return null;
            }
        #endregion // Copying property values

        public void AnnouncePublishing (bool publishing)
            {
            // Controls whether GetPublishedPresentationProperties returns data and whether
            // GetProperties ignores unavailable commands when collecting friends.
            m_isPublishing =  publishing;
            }

        private ECInstanceList GetCivilMSProperties(ObjectKey ecKey, IObjectSpace objectSpace)
            {
            // Gathers instances from the MS providers registered along the object's type chain,
            // most derived type first. Returns an empty list if the key does not resolve.
            ECInstanceList ecInstanceList = new ECInstanceList();
            object obj = GetObjectFromObjectKey(objectSpace, ecKey);
            if (null != obj)
                {
                IEnumerable<PropertiesProvider> propertyProviders = GetMSPropertyProviders(obj);

                GetObjectECInstance(objectSpace, obj, ecInstanceList, propertyProviders);
                }
            return ecInstanceList;
            }

        public void SetPropertiesObjectSpace (IObjectSpace objectSpace)
            {
            m_propertiesObjectSpace = objectSpace;
            }

        public bool IncludeInIModel(IObjectSpace objectSpace, ObjectKey ecKey)
            {
            // Returns false for a missing object, an object without a handler, or a handler whose
            // command is unavailable; otherwise the handler decides.
            object obj = GetObjectFromObjectKey (objectSpace, ecKey);

            if (null == obj)
                {
                return false;
                }

            ObjectHandler objectHandler = GetObjectHandler(obj);
            if (objectHandler != null)
                {
                if (!objectHandler.IsCommandAvailable)
                    {
                    return false;
                    }
                return objectHandler.IncludeInIModel(ObjectSpace, obj);
                }
            return false;
            }

        public ECInstanceList GetPublishedPresentationProperties(IObjectSpace objectSpace, ObjectKey ecKey)
            {
            // Same as GetProperties, except that friend properties are always collected in
            // publishing mode.
            ECInstanceList ecInstanceList = new ECInstanceList();
            IList<object> visitedObjects = new List<object>();

            object obj = GetObjectFromObjectKey (objectSpace, ecKey);
            if (obj != null)                
                {
                GetPublishedPresentationProperties(objectSpace, obj, ecInstanceList, visitedObjects);
                }
            return ecInstanceList;
            }

        private void GetPublishedPresentationProperties(IObjectSpace objectSpace, object obj, ECInstanceList ecInstanceList, IList<object> visitedObjects)
            {
            GetObjectECInstance(objectSpace, obj, ecInstanceList);

            ObjectHandler objectHandler = GetObjectHandler(obj);
            if (objectHandler != null)
                {
                if (!objectHandler.IsCommandAvailable)
                    {
                    return;
                    }
                // Passing true asks FriendsManager for publishing-mode friend properties.
                FriendsManager.GetInstance().AddPropertiesOfFriends(objectSpace, obj, ecInstanceList, visitedObjects, true);
                }
            }

        public ECInstanceList GetProperties(IObjectSpace objectSpace, ObjectKey ecKey)
            {
            // visitedObjects is shared across the whole friend walk for one request.
            ECInstanceList ecInstanceList = new ECInstanceList();
            IList<object> visitedObjects = new List<object>();

            object obj = GetObjectFromObjectKey (objectSpace, ecKey);
            if (obj != null)               
                {
                GetProperties(objectSpace, obj, ecInstanceList, visitedObjects);
                }
            return ecInstanceList;
            }

        private void GetProperties(IObjectSpace objectSpace, object obj, ECInstanceList ecInstanceList, IList<object> visitedObjects)
            {
            GetObjectECInstance(objectSpace, obj, ecInstanceList);
            ObjectHandler objectHandler = GetObjectHandler(obj);
            if (objectHandler != null)
                {
                // While publishing, friends are still collected even when the handler's command is
                // unavailable.
                if (!objectHandler.IsCommandAvailable && !m_isPublishing)
                    {
                    return;
                    }
                FriendsManager.GetInstance().AddPropertiesOfFriends(objectSpace, obj, ecInstanceList, visitedObjects, m_isPublishing);
                }
            }

        /// <summary>
        /// Creates an object that typically implements <see cref="IECInstance"/>, a <see cref="ECInstance"/>, or a <see cref="LightweightInstance"/>
        /// to hold an <see cref="ECClass"/> from the ECClasses, as required by <see cref="DataSource.GetValue(IECArrayElementEditorControl, ECArrayPropertyDescriptor, int, ref bool)"/>
        /// for a value held by an instance or an instance list within a hierarchy that a <see cref="ObjectSpace"/>/<see cref="IObjectSpace"/> manages.
        /// Also populates <paramref name="allInstances"/> with instances for <see cref="DataSource.GetECClassesForValueHolder(IECArrayElementEditorControl, ECArrayPropertyDescriptor, int)"/>.
        /// The properties contained in the resulting object are the properties that an ECPropertyControl will display in the ECMasterPropertyGrid.
        /// </summary>
        /// <param name="objectSpace">
        /// The ObjectSpace that contains object <paramref name="obj"/>.
        /// </param>
        /// <param name="obj">
        /// An object that represents a point upon which to start tracing the properties that should be displayed in the ECMasterPropertyGrid.
        /// </param>
        /// <param name="classes">
        /// Classes from the properties that the result holds.
        /// </param>
        /// <param name="allInstances">
        /// Outputs all instances contained by the result. An instance is not contained if it is read-only
        /// because it is associated with an UnresolvedDomainObjectController in the designFile.
        /// </param>
        /// <returns>
        /// An object that holds <see cref="IECInstance"/>s with a property that corresponds to <paramref name="ECClass"/>, 
        /// and another property that relates the instances to one another.
        /// This property is similar to the one provided by JoinedECClass 
        /// The created object may also hold an instance of type <see cref="ModelInstance"/>.
        /// </returns>
        public IECInstance GetPropertiesForECGrid(IObjectSpace objectSpace, object obj, IList<IECClass> classes, out ECInstanceList allInstances)
            {
            // Forwards to the internal builder, which returns the root instance and fills
            // allInstances with every instance it linked.
            return GetPropertiesForECGridInternal (objectSpace, obj, classes, out allInstances);
            }

        /// <summary>
        /// Creates an object that typically implements <see cref="IECInstance"/>, a <see cref="ECInstance"/>, or a <see cref="LightweightInstance"/>
        /// to hold an <see cref="ECClass"/> from the ECClasses, as required by <see cref="DataSource.GetValue(IECArrayElementEditorControl, ECArrayPropertyDescriptor, int, ref bool)"/>
        /// for a value held by an instance or an instance list within a hierarchy that a <see cref="ObjectSpace"/>/<see cref="IObjectSpace"/> manages.
        /// </summary>
        /// <param name="objectSpace">
        /// The ObjectSpace that contains object <paramref name="obj"/>.
        /// </param>
        /// <param name="obj">
        /// An object that represents a point upon which to start tracing the properties that should be displayed in the ECMasterPropertyGrid.
        /// </param>
        /// <param name="classes">
        /// Classes from the properties that the result holds.
        /// </param>
        /// <returns>
        /// An object that holds <see cref="IECInstance"/>s with a property that corresponds to <paramref name="ECClass"/>, 
        /// and another property that relates the instances to one another.
        /// This property is similar to the one provided by JoinedECClass 
        /// The created object may also hold an instance of type <see cref="ModelInstance"/>.
        /// </returns>
        public IECInstance GetPropertiesForECGrid(IObjectSpace objectSpace, object obj, IList<IECClass> classes)
            {
            // The caller does not receive the list, so it is discarded.
            ECInstanceList allInstances = new ECInstanceList();
            return GetPropertiesForECGridInternal(objectSpace,obj,classes,out allInstances);
            }

        private IECInstance GetPropertiesForECGridInternal(IObjectSpace objectSpace, object obj, IList<IECClass> classes, out ECInstanceList allInstances)
            {
            // MS provider instances are gathered first and regular and friend instances after
            // them, so the first MS instance, if any, becomes the root. Every later instance is
            // linked to the root through a temporary relationship. For instances of classes A, B
            // and C, the root is A, the relationships are ECGRID_REL__A__B and ECGRID_REL__A__C,
            // and classes receives A and both relationships. An empty list returns null.
            ECInstanceList ecInstanceList = new ECInstanceList();
            IList<object> visitedObjects = new List<object>();
            IEnumerable<PropertiesProvider> msPropertyProviders = GetMSPropertyProviders (obj);

            GetObjectECInstance (objectSpace, obj, ecInstanceList, msPropertyProviders);
            GetProperties (objectSpace, obj, ecInstanceList, visitedObjects);

            IECInstance firstInstance = null;
            foreach (IECInstance instance in ecInstanceList)
                {
                if (null == instance.Enabler)
                    {
                    instance.Enabler = NavEnablerNameHolder.Instance;
                    }
                // Instances without an id get one derived from the object's key; such instances
                // are cast to LightweightInstance.
                if (String.IsNullOrEmpty(instance.InstanceId))
                    {
                    (instance as LightweightInstance).InstanceId = InstanceIdHelper.GetInstanceId(objectSpace.GetObjectKey(obj));
                    }
                if (null == firstInstance)
                    {
                    firstInstance = instance;
                    AddClassIfUnique(instance.ClassDefinition, classes);
                    }
                else
                    {
                    String relName = TEMPORARY_ECGRID_RELATIONSHIP + firstInstance.ClassDefinition.Name + "__" + instance.ClassDefinition.Name;
                    // Relationship classes are stored in Schema, so each class pair is created
                    // once and reused by later grids.
                    IECRelationshipClass relationship = Schema.GetClass(relName) as IECRelationshipClass;
                    if (null == relationship)
                        {
                        relationship = new PresentationRelationshipClass(relName);
                        relationship.Source.AddClass(firstInstance.ClassDefinition);
                        relationship.Target.AddClass(instance.ClassDefinition);
                        Schema.AddClass(relationship);
                        }
                    AddClassIfUnique(relationship, classes);
                    // Each link gets a new GUID as its relationship instance id.
                    firstInstance.GetRelationshipInstances().Add(relationship, RelatedInstanceDirection.Forward, instance, Guid.NewGuid().ToString());
                    }
                }

            allInstances = ecInstanceList;
            return firstInstance;
            }

        private void AddClassIfUnique(IECClass classToAdd, IList<IECClass> classes)
            {
            // Uniqueness is by class name, not by reference.
            foreach (IECClass cls in classes)
                {
                if (cls.Name == classToAdd.Name)
                    {
                    return;
                    }
                }
            classes.Add(classToAdd);
            }

        private void CheckPropertyProviderFilters(ref PresentationFilterReturnValue returnValue, ObjectHandler objHdlr, object obj, string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet)
            {
            // Providers come most-derived type first. The first one that answers Disabled stops
            // the loop, and the friends check below is skipped.
            IEnumerable<PropertiesProvider> propertyProviders = GetPropertyProviders(obj);
            foreach (PropertiesProvider propertyProvider in propertyProviders)
                {
                if (null != propertyProvider)
                    {
                    propertyProvider.InternalFilterProperty(ref returnValue, obj, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);
                    if (returnValue == PresentationFilterReturnValue.Disabled)
                        {
                        return;
                        }
                    }
                }
            
            // Filter handling for properties that are derived from friends.
            FriendsManager.GetInstance().CheckPropertyProviderFilters(ObjectSpace, ref returnValue, objHdlr, obj, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);
            }

        PresentationFilterReturnValue IHandlerDispatcher.FilterProperty(ObjectKey ecKey, string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet)
            {
            // Disabled is the value returned when filtering throws, so a failing filter never
            // leaves a property editable.
            return ManagedCallBack(() => FilterProperty(ecKey, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet), PresentationFilterReturnValue.Disabled);
            }

        private PresentationFilterReturnValue FilterProperty(ObjectKey ecKey, string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet)
            {
            // Decides whether a property is shown normally, read-only or disabled. Comparisons
            // like returnValue < Disabled use the enum's numeric order.
            object obj = null;
            // The space associated with the property's instance is preferred, and the active space
            // is used when the instance has none.
            IObjectSpace objSpace = GetAssociatedObjectSpace(propertyValue);
            if (null == objSpace)
                {
                objSpace = m_objectSpace;
                }

            if (null == objSpace)
                {
                return default(PresentationFilterReturnValue);
                }
            if (objSpace.IsDisposed)
                {
                // A disposed space disables the property outright.
                return PresentationFilterReturnValue.Disabled;
                }

            if (null != ecKey)
                {
                obj = GetObjectFromObjectKey(objSpace, ecKey);
                }
            else
                {
                // Without a key, the object comes from the lightweight instance's own data.
                LightweightInstance instance = propertyValue.Instance as LightweightInstance;
                if (null != instance)
                    {
                    obj = instance.InstanceData;
                    }
                }

            if (null == obj)
                {
                return default(PresentationFilterReturnValue);
                }
            ObjectHandler objHdlr = GetObjectHandler(obj);

            // Access strings containing a dot, such as struct members, get the default result
            // without any filter being asked.
            if (propertyValue.AccessString.Contains("."))
                {
                return default(PresentationFilterReturnValue);
                }

            if (objHdlr != null && !objHdlr.IsCommandAvailable)
                {
                // An unavailable handler command makes every property of the object read-only
                // before any filter runs.
                return PresentationFilterReturnValue.Readonly;
                }

            PresentationFilterReturnValue returnValue = default(PresentationFilterReturnValue);

            if ((propertyEnabler == MS_PROPS_PROPERTY_ENABLER_NAME && category == MS_GEOMETRYCATEGORY) || 
                (propertyEnabler != CIVIL_OBJECTS_PROPERTY_ENABLER_NAME &&  propertyEnabler != CIVIL_NAVNODE_PROPERTY_ENABLER_NAME))
                {
                CheckPropertyProviderFilters(ref returnValue, objHdlr, obj, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);
                }

            if(null != objHdlr && returnValue < PresentationFilterReturnValue.Disabled)
                {
                if(propertyEnabler == CIVIL_NAVNODE_PROPERTY_ENABLER_NAME || propertyEnabler == CIVIL_OBJECTS_PROPERTY_ENABLER_NAME)
                    {
                    // The handler's own filter runs only for the civil enablers, and only while
                    // nothing has disabled the property.
                    objHdlr.InternalFilterProperty(ref returnValue, obj, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);
                    }
                }

            // A read-only property value raises any result below Disabled to Readonly.
            if(returnValue < PresentationFilterReturnValue.Disabled && propertyValue.IsReadOnly)
                {
                returnValue = PresentationFilterReturnValue.Readonly;
                }
            return returnValue;
            }

        public bool FilterManipulatorControl(object obj, ManipulatorControl manipulatorControl)
            {
            // Walks from the object's runtime type up to object and asks each bucket's handler.
            // The first true answer stops the walk. True means the control is filtered out, as
            // AddManipulatorControlsOfObject shows by adding only controls that return false.
            bool retValue = false;
            Type curType = obj.GetType();
            IECPropertyManipulator propertyManipulator = manipulatorControl as IECPropertyManipulator;
            ObjectKey key = GetObjectKeyFromObject(m_objectSpace, obj);
            while (curType != typeof(object))
                {
                HandlerBucket curHandlerBucket = GetHandlerBucket(curType, false);
                if (curHandlerBucket != null)
                    {
                    ObjectHandler objectHandler = curHandlerBucket.GetObjectHandler(obj);
                    if (objectHandler != null)
                        {
                        if (null != propertyManipulator)
                            {
                            retValue = objectHandler.FilterManipulatorControl(obj, propertyManipulator.PropertyValue, manipulatorControl);
                            }
                        else
                            {
                            retValue = objectHandler.FilterManipulatorControl(obj, null, manipulatorControl);
                            }
                        }
                    }
                if (retValue)
                    {
                    break;
                    }
                curType = curType.BaseType;
                }
            return retValue;
            }

        IObjectManipulator IHandlerDispatcher.GetObjectManipulator(ObjectKey ecKey)
            {
            return ManagedCallBack(() =>
                {
                IObjectSpace objectSpace = null;
                // Object-space keys need an active space and get an isolated copy of it; other
                // keys pass a null space to the manipulator.
                if (ecKey.IsObjectSpaceKey)
                    {
                    if (m_objectSpace == null)
                        {
                        return null;
                        }
                    objectSpace = m_objectSpace.GetIsolated();
                    }

                return new ComplexManipulatorBase(this, objectSpace, m_actionMenuActivator, ecKey);
                }, null);
            }

        internal IList<InPlaceAction> GetObjectActions(Bentley.RalmeNo.CadSystem.IViewLocatedObjectKeyHolder objectKeyHolder)
            {
            // With no active space the provider receives null. An exception yields an empty list.
            return ManagedCallBack(() =>
                {
                IObjectSpace objectSpace = null;
                if (m_objectSpace != null)
                    {
                    objectSpace = m_objectSpace.GetIsolated();
                    }
                LocalActionProvider localProvider = new LocalActionProvider(this, objectSpace, objectKeyHolder);
                return localProvider.DoCreateActionList();
                }, new List<InPlaceAction>());
            }

        /// <summary>
        /// Builds tool strip items for actions flagged for the QuickToolBox. Actions with children
        /// become drop-down buttons whose items are built recursively with the same filter; leaf
        /// actions become buttons wired to the action's click handler.
        /// </summary>
        private ToolStripItem[] GetToolStripItems(IList<InPlaceAction> actions)
            {
            List<ToolStripItem> toolBarItems = new List<ToolStripItem>();
            foreach (InPlaceAction inPlaceAction in actions)
                {
                if ((inPlaceAction.Availability & InPlaceActionAvailability.QuickToolBox) == InPlaceActionAvailability.QuickToolBox)
                    {
                    // DelayDispose is set on every shown action, so the action lives as long as
                    // its tool strip item.
                    inPlaceAction.DelayDispose = true;

                    Size desiredSize = QuickTool.GetImageSizeToUse();
                    Image desiredImage = Bentley.UI.NamedImageManager.Instance.GetImageBySize(inPlaceAction.IconName, desiredSize);

                    // A missing icon falls back to the image named "Warning" at the same size.
                    if (desiredImage == null)
                        {
                        desiredImage = Bentley.UI.NamedImageManager.Instance.GetImageBySize("Warning", desiredSize);
                        }
                    ToolStripItem menuItem;
                    if (inPlaceAction.HasChildren)
                        {
                        menuItem = new QuickToolDropDownButton(desiredImage, inPlaceAction.ActionName, GetToolStripItems(inPlaceAction.Children));
                        }
                    else
                        {
                        menuItem = new QuickTool(desiredImage, inPlaceAction.ActionName);
                        menuItem.Click += new EventHandler(inPlaceAction.OnMenuClick);
                        menuItem.Tag = inPlaceAction;
                        }
                    // Text is shown next to the image only when the action provides one.
                    if (!String.IsNullOrEmpty(inPlaceAction.Text))
                        {
                        menuItem.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
                        menuItem.Text = inPlaceAction.Text;
                        }
                    toolBarItems.Add(menuItem);
                    }
                }
            return toolBarItems.ToArray();
            }

        public IList<ToolStripItem> GetObjectQuickTools(Bentley.RalmeNo.CadSystem.IViewLocatedObjectKeyHolder hitPath)
            {
            List<ToolStripItem> ret = new List<ToolStripItem>();
            IList<InPlaceAction> inPlaceAction = GetObjectActions(hitPath);
            ret.AddRange(GetToolStripItems(inPlaceAction));
            return ret;
            }

        private ObjectHandler GetHandler(ObjectKey ecKey)
            {
            // Object-space keys whose object is unresolved in the active space get no handler,
            // which turns off quick tools for them.
            object obj = GetObjectFromObjectKey(m_objectSpace, ecKey);
            if (null == obj)
                {
                return null;
                }
            if (ecKey.IsObjectSpaceKey)
                {
                if (m_objectSpace.IsObjectUnresolved(obj))
                    {
                    return null;
                    }
                }
            return GetHandler(obj);
            }

        public bool AllowsQuickTools(ObjectKey ecKey)
            {
            // In DWG mode quick tools are always refused.
            if (!m_designFile.DWGMode)
                {
                ObjectHandler objectHandler = GetHandler(ecKey);
                if (null != objectHandler)
                    {
                    return objectHandler.AllowsQuickTools;
                    }
                }
            return false;
            }

        public bool AllowsQuickPropertiesTool(ObjectKey ecKey)
            {
            ObjectHandler objectHandler = GetHandler(ecKey);
            // Both flags must be true, so an object that disallows quick tools also loses the
            // quick properties tool.
            return objectHandler != null && (objectHandler.AllowsQuickTools && objectHandler.AllowsQuickPropertiesTool);
            }

        public bool AllowsQuickDeleteTool(ObjectKey ecKey)
            {
            // Non-object-space keys always allow deletion. Object-space keys refuse it for
            // read-only objects or when the handler disallows quick tools or quick delete; an
            // object with no handler allows it.
            if (ecKey.IsObjectSpaceKey)
                {
                object obj = GetObjectFromObjectKey(m_objectSpace, ecKey);
                if (m_objectSpace.IsReadOnly(obj))
                    {
                    return false;
                    }
                ObjectHandler objectHandler = GetHandler(ecKey);
                if (null != objectHandler)
                    {
                    if (!objectHandler.AllowsQuickTools || !objectHandler.AllowsQuickDeleteTool(obj))
                        {
                        return false;
                        }
                    }
                }
            return true;
            }

        /// <summary>
        /// Get ITransformManipulator for object to support in-place graphic manipulation or manipulation dialog.
        /// </summary>
        /// <param name="ecKey">
        /// ObjectKey for the object.
        /// </param>
        /// <param name="opType">
        /// Type of operation.
        /// </param>
        /// <param name="modify">
        /// Type of modification.
        /// </param>
        /// <returns>
        /// An ITransformMainpulator.
        /// </returns>
        ITransformManipulator IHandlerDispatcher.GetTransformManipulator(ObjectKey ecKey, AgendaOperation opType, AgendaModify modify)
            {
            // A null result is what the caller receives on an exception.
            return ManagedCallBack(() => GetTransformManipulator(ecKey, opType, modify), null);
            }

        /// <summary>
        /// Get ITransformManipulator for object to support in-place graphic manipulation or manipulation dialog.
        /// </summary>
        /// <param name="ecKey">
        /// ObjectKey for the object.
        /// </param>
        /// <param name="opType">
        /// Type of operation.
        /// </param>
        /// <param name="modify">
        /// Type of modification.
        /// </param>
        /// <returns>
        /// An ITransformMainpulator.
        /// </returns>
        private ITransformManipulator GetTransformManipulator(ObjectKey ecKey, AgendaOperation opType, AgendaModify modify)
            {
            // The manipulator is returned only when its OnInitialize accepts the isolated space,
            // operation and modification; otherwise the result is null.
            IObjectSpace objectSpace = null;
            if (ecKey.IsObjectSpaceKey)
                {
                if (m_objectSpace == null)
                    {
                    return null;
                    }
                objectSpace = m_objectSpace.GetIsolated();
                }
            object obj = GetObjectFromObjectKey(objectSpace, ecKey);
            if (obj == null)
                {
                return null;
                }
            ObjectHandler objectHandler = GetObjectHandler(obj);
            if (objectHandler != null)
                {
                ITransformManipulator transformManip = objectHandler.TransformManipulator;
                if (transformManip != null)
                    {
                    if (transformManip.OnInitialize(objectSpace, opType, modify))
                        {
                        return transformManip;
                        }
                    }
                }
            return null;
            }


        IVertexManipulator IHandlerDispatcher.GetVertexManipulator(ObjectKey ecKey, bool insert, Bentley.RalmeNo.CadSystem.IHitPath path)
            {
            // clearObjectSpace is true here, so an exception also clears the active space. The
            // manipulator is returned only if OnInitialize accepts it.
            return ManagedCallBack(() =>
                {
                IObjectSpace objectSpace = null;
                if (ecKey.IsObjectSpaceKey)
                    {
                    if (m_objectSpace == null)
                        {
                        return null;
                        }
                    objectSpace = m_objectSpace.GetIsolated();
                    }
                object obj = GetObjectFromObjectKey(objectSpace, ecKey);
                if (obj == null)
                    {
                    return null;
                    }
                IVertexManipulator manipulator = GetVertexManipulator(obj);
                if (manipulator != null)
                    {
                    if (manipulator.OnInitialize(objectSpace, insert, path))
                        {
                        return manipulator;
                        }
                    }
                return null;
                }, null, true);
            }

        /// <summary>
        /// Returns a NavObject for the specified ObjectKey for the selectionTree root provider.
        /// This is for Civil Tree implementaton only.  Call GetNavObject if you want for any other
        /// provider.
        /// </summary>
        public  NavObject GetNavObjectForSelection (ObjectKey ecKey)
            {
            // The first call creates the selection-tree space and skips the pool lookup, since
            // nothing can be pooled against a brand-new space yet. Later calls return a pooled
            // node when one exists.
            if (null == m_selectionTreeObjectSpace)
                {
                if (null == m_objectSpace)
                    {
                    return null;
                    }
                m_selectionTreeObjectSpace = m_objectSpace.GetIsolated();
                }
            else
                {
                // First check the NavigatorNodePool to see if the NavObject is created.
                IObjectSpace associatedObjectSpace = m_selectionTreeObjectSpace;
                NavObject navigatorNode = NavigatorNodePool.Instance.GetNavObject(SELECTION_TREE, ref associatedObjectSpace, ecKey);
                if (null != navigatorNode)
                    {
                    return navigatorNode;
                    }
                }

            // The context id ties the lookup to the selection tree and its space, and GetNavObject
            // resolves both back from it.
            String contextId = NavigatorNodePool.Instance.GetTreeContextId(SELECTION_TREE, m_selectionTreeObjectSpace);
            return GetNavObject (null, contextId, ecKey, 0);
            }

        /// <summary>
        /// Returns a NavObject for the specified ObjectKey for the Civil Browser root provider.
        /// This is for Civil Browser implementaton only.  Call GetNavObject if you want for any other
        /// provider.
        /// </summary>
        public  NavObject GetNavObjectForPropertyObjectSpace (ObjectKey ecKey)
            {
            // Uses the "SelectionTree_2" context over the properties space;
            // InvalidateObjectSpace(IObjectSpace) clears the same context.
            String contextId = NavigatorNodePool.Instance.GetTreeContextId("SelectionTree_2", m_propertiesObjectSpace);
            return GetNavObject (null, contextId, ecKey, 0);
            }

        public NavObject GetNavObject(NavObject parent, String treeContextId, ObjectKey ecKey, int movedIndex)
            {
            String providerName;
            // The tree context id yields both the object space and the provider name used for
            // pooling.
            IObjectSpace objectSpace = NavigatorNodePool.Instance.GetObjectSpace(treeContextId, out providerName);
            
            object obj = GetObjectFromObjectKey (objectSpace, ecKey);
            if (null == obj)
                {
                return null;
                }
            ObjectHandler objectHandler = GetObjectHandler(obj);
            if (null == objectHandler)
                {
                return null;
                }
            NavObject navObj = objectHandler.NavObject;
            if (null == navObj)
                {
                return null;
                }
            // MovedIndex is set on the handler's NavObject before the pool check, including when a
            // pooled node is returned.
            navObj.MovedIndex = movedIndex; // So objects can get to this information when fired

            // First check the NavigatorNodePool to see if the NavObject is created.
            NavObject navigatorNode = NavigatorNodePool.Instance.GetNavObject(providerName, ref objectSpace, obj, navObj.UniqueTypeName);
            if (null != navigatorNode)
                {
                return navigatorNode;
                }
            // A new node is initialized with the key's string form and the given parent, then
            // pooled so the next request returns it.
            navObj.Initialize (objectSpace, ecKey.ToString(), obj, providerName, parent);
            NavigatorNodePool.Instance.Add(providerName, objectSpace, ecKey, navObj);
            return navObj;
            }


        /// <summary>
        /// Returns a NavObject for the specified ObjectKey, AND for the specified providerName.
        /// </summary>       
        public NavObject GetNavObject (String treeContextId, ObjectKey ecKey)
            {
            // Only looks in the pool and never creates a node, so it returns null for nodes not
            // built yet.
            String providerName;
            IObjectSpace objectSpace = NavigatorNodePool.Instance.GetObjectSpace(treeContextId, out providerName);
            object obj = GetObjectFromObjectKey(objectSpace, ecKey);

            if (null == obj)
                {
                return null;
                }

            ObjectHandler objectHandler = GetObjectHandler(obj);
            if (null == objectHandler)
                {
                return null;
                }

            NavObject navObj = objectHandler.NavObject;
            if (null == navObj)
                {
                return null;
                }

            return NavigatorNodePool.Instance.GetNavObject (providerName, ref objectSpace, obj, navObj.UniqueTypeName);
            }

        public NavObject GetNavObject(String treeContextId, ObjectKey ecKey, String uniqueId)
            {
            String providerName;
            IObjectSpace objectSpace = NavigatorNodePool.Instance.GetObjectSpace (treeContextId, out providerName);

            // Looks up a pooled node by unique id; a context id with no space returns null.
            if (null != objectSpace)
                {
                NavObject navigatorNode = NavigatorNodePool.Instance.GetNavObject(providerName, objectSpace, ecKey, uniqueId);
                if (null != navigatorNode)
                    {
                    return navigatorNode;
                    }
                }
            return null;
            }

        internal NavObject GetNavObject (string treeProviderName, IObjectSpace objectSpace, object obj, NavObject parent, uint order)
            {
            // Same pool-or-create pattern as the public overload, but the key is derived from the
            // object. SortPriority is set to the requested order.
            ObjectHandler objectHandler = GetObjectHandler(obj);
            if (null != objectHandler)
                {
                NavObject navObj = objectHandler.NavObject;
                if (null != navObj)
                    {
                    navObj.SortPriority = order;
                    ObjectKey key = GetObjectKeyFromObject (objectSpace, obj);
                    NavObject node = NavigatorNodePool.Instance.GetNavObject (treeProviderName, ref objectSpace, obj, navObj.UniqueTypeName);
                    if (null != node)
                        {
                        return node;
                        }

                    navObj.Initialize (objectSpace, key.ToString(), obj, treeProviderName, parent);
                    NavigatorNodePool.Instance.Add (treeProviderName, objectSpace, key, navObj);
                    return navObj;
                    }
                }
            return null;
            }

        /// <summary>
        /// Asks Handler for node to set as parent for scrolling to selected element in tree.
        /// Example method would be for Civil Alignment that returned element had a PI element as a parent
        /// instead of the CivilAlignmentElement parent returned for tree expansion.
        /// </summary>
        /// <param name="ecKey"> ObjectKey of element for which to return expand parent.</param>
        /// <returns>Return ECObjects.InstanceId of element that parent Select.</returns>
        ObjectKey IHandlerDispatcher.GetParentForSelectionExpand(ObjectKey ecKey)
            {
            // Returns null when the object has no handler, when its command is unavailable, or
            // when the handler names no parent.
            ObjectKey retKey = null;
            object obj = GetObjectFromObjectKey(m_objectSpace, ecKey);
            if (null != obj)
                {
                ObjectHandler objectHandler = GetObjectHandler(obj);
                if (null != objectHandler)
                    {
                    if (!objectHandler.IsCommandAvailable)
                        {
                        return null;
                        }
                    object retObj = objectHandler.GetParentForSelectionExpand(obj);
                    if (retObj != null)
                        {
                        retKey = GetObjectKeyFromObject(m_objectSpace, retObj);
                        }
                    }
                }
            return retKey;
            }

        IDrawHandler IHandlerDispatcher.GetDrawHandler(ObjectKey key)
            {
            // Resolves in the active space and returns the draw handler, which is null when the
            // handler's command is unavailable.
            object obj = GetObjectFromObjectKey(m_objectSpace, key);
            if (obj == null)
                {
                return null;
                }
            return GetDrawHandler(obj);
            }

        void IHandlerDispatcher.CallDrawHandler(ObjectKey key, IDrawHandler handler, Bentley.RalmeNo.Graphics.IViewContext viewContext)
            {
            // Unlike Draw, this resolves the key in the active space rather than in the draw copy,
            // and it skips everything when handler is null.
            if (null != handler)
                {
                if (key.IsObjectSpaceKey && ObjectSpaceDisposed)
                    {
                    return;
                    }
                object obj = GetObjectFromObjectKey(m_objectSpace, key);
                if (null == obj)
                    {
                    return;
                    }
                handler.Draw(obj, viewContext);
                }
            }

        public static void RestartCurrentCommand()
            {
            // Reads the session manager of the single instance, so Initialize must have run.
            Instance.m_sessionManager.RestartCurrentCommand();
            }

        internal void SetCurrentCommandName(string commandName)
            {
            m_sessionManager.SetCurrentCommandName(commandName);
            }

        internal object GetObjectFromObjectKey(IObjectTracker objectSpace, ObjectKey objectKey)
            {
            return GetObjectFromObjectKey(objectSpace, objectKey, false);
            }

        internal object GetObjectFromObjectKeyAllowUnresolved(IObjectTracker objectSpace, ObjectKey objectKey)
            {
            return GetObjectFromObjectKey(objectSpace, objectKey, true);
            }

        /// <summary>
        /// Object-space keys need a space: deleted objects yield null, and unresolved objects yield
        /// null unless allowUnresolved is set. Every other key ignores objectSpace and goes to the
        /// registered key spaces in order, stopping at the first non-null object. A null key
        /// returns null.
        /// </summary>
        private object GetObjectFromObjectKey(IObjectTracker objectSpace, ObjectKey objectKey, bool allowUnresolved)
            {
            object ret = null;
            if (null == objectKey)
                {
                return ret;
                }

            if (objectKey.IsObjectSpaceKey)
                {
                if (null != objectSpace)
                    {
                    if (objectSpace.IsObjectDeleted (objectKey))
                        {
                        ret = null;
                        }
                    else
                        {
                        ret = objectSpace.GetObject (objectKey);
                        }

                    if(!allowUnresolved)
                        {
                        if(null != ret && objectSpace.IsObjectUnresolved(ret))
                            {
                            ret = null;
                            }
                        }
                    }
                }
            else if (null != m_objectKeySpaces)
                {
                foreach (ObjectKeySpace keySpace in m_objectKeySpaces)
                    {
                    ret = keySpace.GetObjectFromObjectKey (objectKey);
                    if (null != ret)
                        {
                        break;
                        }
                    }
                }
            return ret;
            }

        public ObjectKey GetObjectKeyFromObject(IObjectTracker objectSpace, object obj)
            {
            ObjectKey ret = null;
            PresentedObjectSubsitute objectStandin = obj as PresentedObjectSubsitute;
            if (null != objectStandin)
                {
                obj = objectStandin.ObjectKeyObject;
                }

            if (null != m_objectKeySpaces)
                {
                foreach (ObjectKeySpace keySpace in m_objectKeySpaces)
                    {
                    ret = keySpace.GetObjectKeyFromObject(obj);
                    if (null != ret)
                        {
                        break;
                        }
                    }
                }

            if (ret == null && objectSpace != null)
                {
                ret = objectSpace.GetObjectKey (obj);
                }

            return ret;
            }

        public ObjectKey GetObjectKeyFromString(string stringKey)
            {
            // Key spaces are asked first, then InstanceIdHelper. For example, an
            // assembly-qualified type name becomes a TypeKey when Type.GetType can load that type.
            ObjectKey ret = null;
            if (null != m_objectKeySpaces)
                {
                foreach (ObjectKeySpace keySpace in m_objectKeySpaces)
                    {
                    ret = keySpace.GetObjectKeyFromString (stringKey);
                    if (null != ret)
                        {
                        break;
                        }
                    }
                }

            if (null == ret)
                {
                ret = InstanceIdHelper.GetObjectKey (stringKey);
                }
            return ret;
            }

        public string GetObjectKeyAsString(ObjectKey objectKey)
            {
            // Key spaces are asked first, then InstanceIdHelper. String.Empty, never null, is
            // returned when neither can describe the key.
            string ret = null;
            if (null != m_objectKeySpaces)
                {
                foreach (ObjectKeySpace keySpace in m_objectKeySpaces)
                    {
                    ret = keySpace.GetObjectKeyAsString(objectKey);
                    if (null != ret)
                        {
                        break;
                        }
                    }
                }

            if (null == ret)
                {
                ret = InstanceIdHelper.GetInstanceId(objectKey);
                }

            if (null == ret)
                {
                return String.Empty;
                }

            return ret;
            }

        public string GetDisplayName(object obj)
            {
            // An empty string, not null, means no display handler applies.
            IDisplayHandler handler = GetDisplayHandler(obj);
            if (null == handler)
                {
                return "";
                }
            return handler.GetDisplayName(obj);
            }

        public bool IsNamed(object obj)
            {
            IDisplayHandler handler = GetDisplayHandler(obj);
            if (null == handler)
                {
                return false;
                }
            return handler.IsNamed(obj);
            }

        public string GetDisplayName(ObjectKey key)
            {
            // Without a handler the result is "[] ID = " followed by the key's text. A key whose
            // object cannot be found returns null.
            IDisplayHandler handler = GetDisplayHandlerFromObjectKey(key);
            if (null == handler)
                {
                return "[] ID = " + key.ToString();
                }
            object obj = GetObjectFromObjectKey(m_objectSpace, key);
            if (null == obj)
                {
                return null;
                }

            return handler.GetDisplayName(obj);
            }

        public void SetDrawTransientFilter(DrawTransientFilterOutDelegate filterOutDelegate)
            {
            // Only one filter is kept. DrawTransients excludes objects for which it returns true
            // until it is replaced.
            m_drawTransientFilterOutDelegate = filterOutDelegate;
            }

        public void DrawTransients(IObjectSpace objectSpace, Bentley.RalmeNo.Graphics.IViewport viewport)
            {
            try
                {
                // Draw and DrawCut callbacks raised during DrawDynamics resolve keys in this
                // space. The finally block clears it even when drawing fails, so later draws
                // return to the draw copy.
                m_objectSpaceForDynamics = objectSpace;
                IList<IECInstance> instances = new List<IECInstance>();
                foreach (IECInstance ecInstance in objectSpace.GetTransientECInstances())
                    {
                    // Each transient instance must be a LightweightInstance, because the cast is
                    // unchecked.
                    object obj = ((LightweightInstance)ecInstance).InstanceData;
                    if ((null == m_drawTransientFilterOutDelegate) || (!m_drawTransientFilterOutDelegate(obj)))
                        {
                        // Objects not filtered out are drawn through their heavyweight form.
                        IECInstance heavyweightInstance = ModelLightweightClass.GetHeavyweightInstance((LightweightInstance)ecInstance);
                        instances.Add(heavyweightInstance);
                        }
                    }
                m_graphicEditor.DrawDynamics(instances.GetEnumerator(), viewport);
                }
            finally
                {
                m_objectSpaceForDynamics = null;
                }
            }

        public void FitViewsToObject(object obj)
            {
            // Key lookups in these view helpers use the active space, so the object must belong to
            // it or be known to a key space.
            ObjectKey key = GetObjectKeyFromObject(m_objectSpace, obj);
            m_graphicEditor.FitViewsToObject(key);
            }

        public void FitViewToObject(Bentley.RalmeNo.Graphics.IViewport viewport, object obj)
            {
            ObjectKey key = GetObjectKeyFromObject(m_objectSpace, obj);
            FitViewToObject(viewport, key);
            }

        public void FitViewToObject(Bentley.RalmeNo.Graphics.IViewport viewport, ObjectKey objKey)
            {
            m_graphicEditor.FitViewToObject(viewport, objKey);
            }

        public void ReDraw(object obj)
            {
            ObjectKey key = GetObjectKeyFromObject(m_objectSpace, obj);
            m_graphicEditor.ReDraw(key);
            }

        internal IObjectSpace ObjectSpace
            {
            get
                {
                return m_objectSpace;
                }
            }

        public bool IsRelatedSpace(IObjectSpace objectSpace)
            {
            // The argument must not be null, since IsRelatedTo is called on it.
            return objectSpace.IsRelatedTo(m_objectSpace);
            }
        /// <summary>
        /// Creates a polymorphic, zero-to-many, embedding relationship with a DisplayOptions
        /// attribute built with false, and adds it to the given schema.
        /// </summary>
        private ECRelationshipClass CreatePresentationRelationshipClass(IECSchema schema, string name, IECClass sourceClass, IECClass targetClass)
            {
            ECRelationshipClass NavObjectRelationship = new PresentationRelationshipClass(name);
            NavObjectRelationship.Source.AddClass(sourceClass);
            NavObjectRelationship.Source.Cardinality = new RelationshipCardinality(StandardCardinality.ZeroMany);
            NavObjectRelationship.Source.IsPolymorphic = true;
            NavObjectRelationship.Target.AddClass(targetClass);
            NavObjectRelationship.Target.Cardinality = new RelationshipCardinality(StandardCardinality.ZeroMany);
            NavObjectRelationship.Target.IsPolymorphic = true;
            NavObjectRelationship.Strength = StrengthType.Embedding;
            EncapsulatedECCustomAttribute<IExtensibleMetadata, DisplayOptions> displayAttr = new DisplayOptions(false);
            NavObjectRelationship.SetCustomAttribute(displayAttr.CreatePopulatedCustomAttributeInstance());
            schema.AddClass(NavObjectRelationship);
            return NavObjectRelationship;
            }

        /// <summary>
        /// Builds the base presentation schema "CivilSchema" 2.1 with prefix "cshm": the
        /// text-field-path attribute class, the base class, the navigation classes and the five
        /// relationship classes. CreatePublishedRequirements runs last, so every class added before
        /// it, relationships included, starts out excluded from publishing.
        /// </summary>
        private IECSchema CreatePresentationSchema()
            {
            IECSchema schema = new ECSchema("CivilSchema", 2, 1, "cshm");// Ok for a default to not be R&D schema.

            ECHelpers.SetBentleySchemaCustomAttributes(schema, false, false);

            // Path customization for Civil ECSchema object
            IECClass textFieldPathAttributeClass = schema.AddClass(CifSchemaConsts.TextFieldPathAttributeClassName, null, false);
            textFieldPathAttributeClass.IsCustomAttribute = true;
            textFieldPathAttributeClass.AddProperty(CifSchemaConsts.TextFieldPathPropertyName, ECObjects.StringType);

            schema.AddClass(BasePresentationClass);
            schema.AddClass(NavObject.GetNavObjectClass());
            schema.AddClass(RootNavObject.GetRootNavObjectClass());

            CreatePresentationRelationshipClass(schema, PRESENTATIONRELATIONSHIP_RELCLASSNAME, StandardClassesHelper.AnyClass, StandardClassesHelper.AnyClass);
            CreatePresentationRelationshipClass(schema, ANYNODETONAVOBJECT_RELCLASSNAME, StandardClassesHelper.AnyClass, NavObject.GetNavObjectClass());
            CreatePresentationRelationshipClass(schema, NAVOBJECTTONAVOBJECT_RELCLASSNAME, NavObject.GetNavObjectClass(), NavObject.GetNavObjectClass());
            CreatePresentationRelationshipClass(schema, SELECTIONNODETONAVOBJECT_RELCLASSNAME, StandardClassesHelper.AnyClass, NavObject.GetNavObjectClass());
            CreatePresentationRelationshipClass(schema, NAVOBJECTTOITEMTYPES_RELCLASSNAME, StandardClassesHelper.AnyClass, StandardClassesHelper.AnyClass);

            //This is for the MS selection set tree. Not for Civil
            string strLocalized = StringLocalizer.Instance.GetLocalizedString("Selection");
            // The localized label is set on the shared NavObject class itself, so it appears
            // wherever that class is shown.
            NavObject.GetNavObjectClass().DisplayLabel = strLocalized;

            CreatePublishedRequirements(schema);
            return schema;
            }

        private void CreatePublishedRequirements(IECSchema schema)
            {
            // Builds the schema holding the quantity/feature attribute class, which SchemaLocator
            // finds by name alone.
            m_PublishCustomAttributesSchema = new ECSchema("CivilQuantitiesCustomAttributesSchema", 1, 0, "qcas");// Ok for a default to not be R&D schema.

            m_PublishCustomAttributesSchema.AddClass(ORDBridgeCustomAttributeClass);
            (new ItemsSchemaIdentifier(false)).ApplyTo(m_PublishCustomAttributesSchema);
            foreach (IECClass cls in schema)
                {
                // Seeds each class with true (excluded) unless it already has an entry, so earlier
                // decisions from provider registration are kept.
                if (!m_classesNotPublish.ContainsKey(cls.Name))
                    {
                    m_classesNotPublish.Add(cls.Name, true);
                    }
                }
            }

        private IECSchema Schema
            {
            get
                {
                // The first access builds the schema and only then registers SchemaLocator, so the
                // locator always finds m_schema already set.
                if(null == m_schema)
                    {
                    m_schema = CreatePresentationSchema();
                    ECObjects.AddSchemaLocater(new SchemaLocator());
                    }
                return m_schema;
                }
            }

        /// <summary>
        /// Lets schema lookups find this manager's schemas. The base schema must match by name and
        /// version, the custom-attribute schema matches by name alone, and presentation schemas
        /// match by name and version; anything else returns null.
        /// </summary>
        private class SchemaLocator : IECSchemaLocater
            {
            int IECSchemaLocater.GetPriority(object context)
                {
                // A fixed priority value reported to the schema lookup.
                return 9999999;
                }
            IECSchema IECSchemaLocater.LocateSchema (string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
                {
                if (ObjectHandlerManager.Instance.Schema.Name == schemaName && ObjectHandlerManager.Instance.Schema.VersionMajor == versionMajor && ObjectHandlerManager.Instance.Schema.VersionMinor == versionMinor)
                    {
                    return ObjectHandlerManager.Instance.Schema;
                    }
                else if (ObjectHandlerManager.Instance.m_PublishCustomAttributesSchema.Name == schemaName)
                    {
                    return ObjectHandlerManager.Instance.m_PublishCustomAttributesSchema;
                    }

                IECSchema retSchema = ObjectHandlerManager.Instance.PresentationSchemas.Values.Where(s => s.Name == schemaName && s.VersionMajor == versionMajor && s.VersionMinor == versionMinor).FirstOrDefault();
                return retSchema;
                }
            }

        public bool IsPresentationInstance(IECInstance instance)
            {
            // Compares by reference with the base schema only, so instances of classes from added
            // presentation schemas report false.
            return instance.ClassDefinition.Schema == Schema;
            }

        public void WritePresentationSchema(string filePath, IList<string> presentationSchema, IList<string> supportingSchema)
            {
            // Writes the base schema first, then every added presentation schema. The flag set
            // afterwards makes later additions register at once.
            SortSchemaForPresentation(filePath, Schema, presentationSchema, supportingSchema);
            foreach (IECSchema schema in PresentationSchemas.Values)
                {
                SortSchemaForPresentation(filePath, schema, presentationSchema, supportingSchema);
                }
            AddedPresentationSchemas = true;
            }

        private void SortSchemaForPresentation(string filePath, IECSchema schema, IList<string> presentationSchema, IList<string> supportingSchema)
            {
            // The first returned path is taken as the schema's own file and the rest as referenced
            // schemas, which are added only if not already listed.
            IList<string> pathList = ECHelpers.WriteSchema(schema, filePath, false, false);
            presentationSchema.Add(pathList[0]);
            for (int i = 1; i < pathList.Count; i++)
                {
                string path = pathList[i];
                if (!supportingSchema.Contains(path))
                    {
                    supportingSchema.Add(path);
                    }
                }
            }

        public IList<string> WritePublishedPresentationSchema(string filePath, IList<string> publishedSchema, IList<string> supportingSchema)
            {
            // Builds a fresh published copy of each schema on every call rather than reusing the
            // cached copies. Only the additional schemas contribute supporting paths here.
            IList<string> pathList = ECHelpers.WriteSchema(CreatePublishedPresentationSchema(m_schema), filePath, false, false);
            publishedSchema.Add(pathList[0]);

            // The loop variable is typed ECSchema, so every PublishedSchemas value must be an
            // ECSchema, or the cast throws.
            foreach (ECSchema schema in PublishedSchemas.Values)
                {
                 pathList = ECHelpers.WriteSchema(CreatePublishedPresentationSchema(schema), filePath, false, false);
                 publishedSchema.Add(pathList[0]);
                 for (int i = 1; i < pathList.Count; i++)
                     {
                     string path = pathList[i];
                    if (!supportingSchema.Contains(path))
                        {
                        supportingSchema.Add(path);
                        }
                    }
                }
            AddedPublishedSchemas = true;
            return publishedSchema;
            }

        internal void CheckInstance(IECInstance ecInstance)
            {
            // An instance whose class belongs to no schema gets its class added to Schema,
            // replacing any class of the same name so the instance's own definition wins.
            if (ecInstance.ClassDefinition.Schema == null)
                {
                IECClass cls = Schema.GetClass(ecInstance.ClassDefinition.Name);
                if (cls != null)
                    {
                    Schema.RemoveClass(cls);
                    }
                Schema.AddClass(ecInstance.ClassDefinition);
                }
            }

        internal static LightweightClass BasePresentationClass
            {
            get
                {
                // Shared by all callers because the field is static; it is created on first use.
                if (null == m_basePresentationClass)
                    {
                    m_basePresentationClass = new LightweightClass(CIF_BASEPRESENTATIONCLASSNAME);
                    }
                return m_basePresentationClass;
                }
            }

        internal static IECClass ORDBridgeCustomAttributeClass
            {
            get
                {
                // Built once and shared; SetQuantityProperty and SetFeatureProperty create their
                // attribute instances from it.
                if (null == m_ordPublishCustomAttribute)
                    {
                    m_ordPublishCustomAttribute = new ECClass(PUBLISHCUSTOMATTRIBUTECLASSNAME, false) { IsCustomAttribute = true, IsDomainClass = false };
                    m_ordPublishCustomAttribute.AddProperty(QUANTITYTYPEATTRIBUTEPROPERTYNAME, ECObjects.IntegerType);
                    m_ordPublishCustomAttribute.AddProperty(FEATURETYPEATTRIBUTEPROPERTYNAME, ECObjects.IntegerType);
                    }
                return m_ordPublishCustomAttribute;
                }
            }

        public static void SetQuantityProperty(IECProperty property, VolumetricPropertyTypes volumetricType)
            {
            // Each call attaches a new attribute instance with only QuantityType set; FeatureType
            // stays unset.
            IECInstance customAttributeInstance = ORDBridgeCustomAttributeClass.CreateInstance();
            customAttributeInstance[QUANTITYTYPEATTRIBUTEPROPERTYNAME].IntValue = (int)volumetricType;
            property.SetCustomAttribute(customAttributeInstance);
            }

        public static void SetFeatureProperty(IECProperty property, FeaturePropertyTypes featureType)
            {
            IECInstance customAttributeInstance = ORDBridgeCustomAttributeClass.CreateInstance();
            customAttributeInstance[FEATURETYPEATTRIBUTEPROPERTYNAME].IntValue = (int)featureType;
            property.SetCustomAttribute(customAttributeInstance);
            }

        public void EnforceFiltering(Type domainClass)
            {
            // Besides marking the type as filtered for publishing, this turns off presentation
            // properties for the property pane across the whole manager.
            m_domainClassesNotPublish.Add(domainClass);
            m_disablePresentationProperties = true;
            }

        internal IInputManager InputManager
            {
            get
                {
                return m_inputManager;
                }
            }

        public bool HeadsUpEditorInUse
            {
            get
                {
                // Reports whether the float editor is in the middle of a property edit.
                return ECFloatEditor.InPropertyEdit;
                }
            }

        #endregion // Accessors/Mutators

        #region Private members
        private HandlerBucket GetHandlerBucket(object obj)
            {
            PresentedObjectSubsitute objectStandin = obj as PresentedObjectSubsitute;
            if (null != objectStandin)
                {
                obj = objectStandin.EffectiveObject;
                }

            Type objType = obj as Type;
            if (null == objType)
                {
                objType = obj.GetType();
                }

            return GetHandlerBucket(objType, false);
            }

        private HandlerBucket GetHandlerBucket(Type objType, bool createIfDoesNotExist)
            {
            // With createIfDoesNotExist a missing bucket is created without a handler, and a null
            // type throws ArgumentOutOfRangeException. Without it, a missing or null type gives
            // null.
            if (objType != null)
                {
                if(m_handlers.ContainsKey(objType))
                    {
                    return m_handlers[objType];
                    }
                else if (createIfDoesNotExist)
                    {
                    HandlerBucket bucket = new HandlerBucket(null);
                    m_handlers.Add(objType, bucket);
                    return bucket;
                    }
                }
            else if (createIfDoesNotExist)
                {
                throw new ArgumentOutOfRangeException ("objType");
                }
            return null;
            }


        public IList<LightweightClass> GetClasses()
            {
            // Collects classes from every bucket's regular and MS providers. An exception from one
            // bucket is swallowed, which also skips that bucket's remaining provider.
            List<LightweightClass> retList = new List<LightweightClass>();
            if (null != m_handlers)
                {
                foreach (HandlerBucket bucket in m_handlers.Values)
                    {
                    try
                        {
                        if(null != bucket.PropertiesProvider)
                            {
                            bucket.PropertiesProvider.GetClasses(null, retList);
                            }
                        if(null != bucket.MSPropertiesProvider)
                            {
                            bucket.MSPropertiesProvider.GetClasses(null, retList);
                            }
                        }
                        catch
                        {
                        }
                    }
                }
            return retList;
            }

        private IDisplayHandler GetDisplayHandlerFromObjectKey(ObjectKey key)
            {
            // Resolves in the active space and returns null when the object cannot be found.
            object obj = GetObjectFromObjectKey(m_objectSpace, key);
            if (obj == null)
                {
                return null;
                }
            return GetDisplayHandler(obj);
            }

        private CommandHandlerProvider GetCommandHandlerProviderFromObjectKey(ObjectKey key)
            {
            object obj = GetObjectFromObjectKey(m_objectSpace, key);
            if (obj == null)
                {
                return null;
                }
            return GetCommandHandlerProvider(obj);
            }

        private CommandHandlerProvider GetCommandHandlerProvider(object obj)
            {
            // The bucket for the object's exact type decides; there is no fallback to base types.
            HandlerBucket curHandlerBucket = GetHandlerBucket(obj);
            if (curHandlerBucket != null)
                {
                return curHandlerBucket.GetCommandHandlerProvider(obj);
                }
            return null;
            }

        private IVertexManipulator GetVertexManipulator(object obj)
            {
            HandlerBucket curHandlerBucket = GetHandlerBucket(obj);
            if (curHandlerBucket != null)
                {
                return curHandlerBucket.GetVertexManipulator(obj);
                }
            return null;
            }

        internal ObjectHandler GetObjectHandler(object obj)
            {
            HandlerBucket curHandlerBucket = GetHandlerBucket(obj);
            if (curHandlerBucket != null)
                {
                return curHandlerBucket.GetObjectHandler(obj);
                }
            return null;
            }

        private IDisplayHandler GetDisplayHandler(object obj)
            {
            HandlerBucket curHandlerBucket = GetHandlerBucket(obj);
            if (curHandlerBucket == null)
                {
                return null;
                }
            return curHandlerBucket.GetDisplayHandler(obj);
            }

        private IDrawHandler GetDrawHandler(object obj)
            {
            HandlerBucket curHandlerBucket = GetHandlerBucket(obj);
            if (curHandlerBucket == null)
                {
                return null;
                }
            return curHandlerBucket.GetDrawHandler(obj);
            }

        private IDrawCutHandler GetDrawCutHandler(object obj)
            {
            HandlerBucket curHandlerBucket = GetHandlerBucket(obj);
            if (curHandlerBucket == null)
                {
                return null;
                }
            return curHandlerBucket.GetDrawCutHandler(obj);
            }
        #endregion // private members

        #region Support for PropertiesProvider objects

        internal IEnumerable<PropertiesProvider> GetPropertyProviders(object obj)
            {
            // Ordered most-derived type first. For C : B : A with providers on C and A, the result
            // is [C's provider, A's provider].
            List<PropertiesProvider> propertyProviders = new List<PropertiesProvider>();
            AddClassPropertyProviders(obj.GetType(), propertyProviders);
            return propertyProviders;
            }

        internal bool HasProperties(Type type)
            {
            // True when the type or any base type below object has a regular properties provider.
            if (type != typeof(Object))
                {
                HandlerBucket curHandlerBucket = GetHandlerBucket(type, false);
                if (curHandlerBucket != null && curHandlerBucket.PropertiesProvider != null)
                    {
                    return true;
                    }
                return HasProperties(type.BaseType);
                }
            return false;
            }

        private void AddClassPropertyProviders(Type type, ICollection<PropertiesProvider> propertyProviders)
            {
            if (type != typeof(object))
                {
                HandlerBucket curHandlerBucket = GetHandlerBucket(type, false);
                if (curHandlerBucket != null && curHandlerBucket.PropertiesProvider != null)
                    {
                    propertyProviders.Add(curHandlerBucket.PropertiesProvider);
                    }
                AddClassPropertyProviders(type.BaseType, propertyProviders);
                }
            }

        internal IEnumerable<PropertiesProvider> GetMSPropertyProviders(object obj)
            {
            List<PropertiesProvider> propertyProviders = new List<PropertiesProvider>();
            AddClassMSPropertyProviders(obj.GetType(), propertyProviders);
            return propertyProviders;
            }

        private void AddClassMSPropertyProviders(Type type, ICollection<PropertiesProvider> propertyProviders)
            {
            if (type != typeof(object))
                {
                HandlerBucket curHandlerBucket = GetHandlerBucket(type, false);
                if (curHandlerBucket != null && curHandlerBucket.MSPropertiesProvider != null)
                    {
                    propertyProviders.Add(curHandlerBucket.MSPropertiesProvider);
                    }
                AddClassMSPropertyProviders(type.BaseType, propertyProviders);
                }
            }

        internal PropertiesProvider GetExtendedPropertiesProvider(object obj)
            {
            // Looks at the exact type's bucket only; base types are not searched.
            HandlerBucket curHandlerBucket = GetHandlerBucket(obj);
            if (curHandlerBucket != null)
                {
                return curHandlerBucket.ExtendedPropertiesProvider;
                }
            return null;
            }
        #endregion // Support for PropertiesProvider objects

        #region Support for ManipulatorControlsProvider objects
        private IEnumerable<IManipulatorControlProvider> GetManipulatorControlProvider(object obj)
            {
            // Collected most-derived type first, like the properties providers.
            List<IManipulatorControlProvider> manipulatorProvider = new List<IManipulatorControlProvider>();
            AddClassManipulatorControlProviders(obj.GetType(), manipulatorProvider);
            return manipulatorProvider;
            }

        private void AddClassManipulatorControlProviders(Type type, ICollection<IManipulatorControlProvider> manipulatorProviders)
            {
            if (type != typeof(object))
                {
                HandlerBucket curHandlerBucket = GetHandlerBucket(type, false);
                if (curHandlerBucket != null && curHandlerBucket.ManipulatorControlProvider != null)
                    {
                    manipulatorProviders.Add(curHandlerBucket.ManipulatorControlProvider);
                    }
                AddClassManipulatorControlProviders(type.BaseType, manipulatorProviders);
                }
            }

        private ActionsProvider GetActionControlProvider(object freindsObj)
            {
            HandlerBucket curHandlerBucket = null;
            Type objType = freindsObj as Type;
            if (null != objType)
                {
                curHandlerBucket = GetHandlerBucket(objType, false);
                }
            else
                {
                curHandlerBucket = GetHandlerBucket(freindsObj);
                }

            if (curHandlerBucket != null)
                {
                return curHandlerBucket.ActionControlProvider;
                }
            return null;
            }
        #endregion // Support for ManipulatorControlsProvider objects

        /// <summary>
        /// Runs method through the exception manager and returns retValue if it throws. The cleanup
        /// lambda clears every object in the active space only when clearObjectSpace is true. The
        /// caller attributes fill in the calling member, file and line for the report.
        /// </summary>
        internal T ManagedCallBack<T>(Func<T> method, T retValue, bool clearObjectSpace=false, string message="",
            [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
            [System.Runtime.CompilerServices.CallerFilePath] string sourceFilePath = "",
            [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0)
            {
            return RalmeNo.ExceptionManager.Instance.ManagedCallBack<T>(method, () =>
                {
                if(clearObjectSpace)
                    {
                    m_objectSpace.ClearAll();
                    }
                }, retValue, message, memberName, sourceFilePath, sourceLineNumber);
            }

        internal void ManagedVoidCallBack(Bentley.RalmeNo.VoidDelegate method, bool clearObjectSpace, string message = "",
            [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
            [System.Runtime.CompilerServices.CallerFilePath] string sourceFilePath = "",
            [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0)
            {
            // Void variant of ManagedCallBack with the same cleanup rule.
            RalmeNo.ExceptionManager.Instance.ManagedVoidCallBack (method, () => 
                {
                if(clearObjectSpace)
                    {
                    m_objectSpace.ClearAll();
                    }
                }, message, memberName, sourceFilePath, sourceLineNumber);
            }

        internal bool ManagedBoolCallBack(Bentley.RalmeNo.BoolDelegate method, bool clearObjectSpace, string message="",
            [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
            [System.Runtime.CompilerServices.CallerFilePath] string sourceFilePath = "",
            [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0)
            {
            // Bool variant of ManagedCallBack with the same cleanup rule; the exception manager
            // supplies the fallback result.
            return RalmeNo.ExceptionManager.Instance.ManagedBoolCallBack (method, () => 
                {
                if(clearObjectSpace)
                    {
                    m_objectSpace.ClearAll();
                    }
                }, message, memberName, sourceFilePath, sourceLineNumber);
            }

        internal static void ecInstance_ECPropertyValueChanged(object sender, ECPropertyValueChangedEventArgs args)
            {
            IObjectSpace objectSpace;
            // The associated space found here is the one changes are persisted to.
            NamedValueAccessor<ObjectSpaceAccessor, IObjectSpace>.TryGetFrom (args.PropertyValue.Instance, out objectSpace);

            LightweightInstance lwInstance = args.PropertyValue.Instance as LightweightInstance;
            if (null == lwInstance)
                {
                return;
                }

            object objInstance = lwInstance.InstanceData;
            DomainObjectController unresolvedObjectController = objInstance as DomainObjectController;
            if (null != unresolvedObjectController)
                {
                objInstance = unresolvedObjectController.DomainObject;
                }
            PresentedObjectSubsitute standin = objInstance as PresentedObjectSubsitute;
            if (null != standin)
                {
                objInstance = standin.ObjectKeyObject;
                }

            if (args.PropertyValue.IsNull)
                {
                // Journals as "CIVILMSTN SETPROPERTY Class.Access=Value". For example, class
                // Alignment, access Name and value A1 give "CIVILMSTN SETPROPERTY
                // Alignment.Name=A1". A null value is journaled with nothing after "=".
                Instance.m_inputManager.JournalKeyin (String.Format("CIVILMSTN SETPROPERTY {0}.{1}={2}", args.PropertyValue.Instance.ClassDefinition.Name, args.PropertyValue.AccessString, String.Empty));
                }
            else
                {
                Instance.m_inputManager.JournalKeyin(String.Format("CIVILMSTN SETPROPERTY {0}.{1}={2}", args.PropertyValue.Instance.ClassDefinition.Name, args.PropertyValue.AccessString, args.PropertyValue.XmlStringValue));
                }

            // The change sequence and transaction bracket the persist, so tree nodes see the
            // change as one unit. The finally block ends both even when persisting fails.
            NavigatorNodePool.Instance.BeginSequenceOfChanges();
            NavigatorNodePool.Instance.StartOSTransaction(objectSpace);
            try
                {
                RalmeNo.ExceptionManager.Instance.ManagedVoidCallBack(() =>
                    {
                    objectSpace.PersistChanges(objInstance);
                    objectSpace.CloseCurrentTransaction();
                    },
                    () => { Instance.ObjectSpace.ClearAll(); }, String.Empty);
                }
            finally
                {
                NavigatorNodePool.Instance.EndOSTransaction(objectSpace);
                NavigatorNodePool.Instance.EndSequenceOfChanges();
                }

            // Edits coming from a complex manipulator that is being disposed, tracked in this
            // space, skip the command restart and preview refresh.
            if(!Object.ReferenceEquals(ComplexManipulatorBase.ObjectTrackerOfDisposingComplexManipulator, objectSpace))
                {
                string keyinString = "CIVILMSTN RESTARTCURRENTCOMMAND";
                Instance.InputManager.SendKeyinAsync(keyinString, InputQueuePosition.End);
                Instance.RefreshPreview();
                }
            }

        #region Support for friend relationships
        public void GetObjectECInstance(IObjectSpace objectSpace, object obj, ECInstanceList ecInstanceList)
            {
            object objectForECInstance = obj;
            PresentedObjectSubsitute objectStandin = obj as PresentedObjectSubsitute;
            if (null != objectStandin)
                {
                objectForECInstance = objectStandin.EffectiveObject;
                }
            IEnumerable<PropertiesProvider> propertyProviders = GetPropertyProviders (objectForECInstance);
            GetObjectECInstance(objectSpace, obj, ecInstanceList, propertyProviders);
            }

        /// <summary>
        /// ecInstanceList will get modified with the value of objecForECInstance. because this is recursive.
        /// </summary>
        private void GetObjectECInstance(IObjectSpace objectSpace, object obj,
            ECInstanceList ecInstanceList, IEnumerable<PropertiesProvider> propertyProviders)
            {
            // Providers receive the EffectiveObject. The object space is associated only when it
            // knows an ECClass for the ObjectKeyObject's type. Every instance in the list,
            // including ones added by earlier calls, gets the default enabler, CheckInstance and,
            // when possible, an association. Association keeps any space an instance already has.
            object objectForECInstance = obj;
            object fundamentalObject = obj;
            PresentedObjectSubsitute objectStandin = obj as PresentedObjectSubsitute;
            if (null != objectStandin)
                {
                objectForECInstance = objectStandin.ObjectKeyObject;
                fundamentalObject = objectStandin.EffectiveObject;
                }
            bool haveObjectSpace = null != objectSpace && objectSpace.GetECClass (objectForECInstance.GetType()) != null;
            foreach (PropertiesProvider propertyProvider in propertyProviders)
                {
                if (null != propertyProvider)
                    {
                    propertyProvider.GetProperties(objectSpace, fundamentalObject, ecInstanceList);
                    }
                }
            foreach (IECInstance instance in ecInstanceList)
                {
                if (null != instance)
                    {
                    if (null == instance.Enabler)
                        {
                        instance.Enabler = NavEnablerNameHolder.Instance;
                        }
                    CheckInstance(instance);
                    if (haveObjectSpace)
                        {
                        AssociateObjectSpace(objectSpace, instance);
                        }
                    }
                }
            }

        internal void AddManipulatorControlsOfObject(IObjectSpace objectSpace, ObjectReference objectRef, ComplexManipulatorBase.ComplexManipulatorControlCache manipulator, ECInstanceList ecInstanceList)
            {
            OneTimeResolveChecker classLevelResolveChecker = null;
            object obj = objectRef.Object;
            // Providers are gathered along the object's type chain, most derived first.
            IEnumerable<IManipulatorControlProvider> manipulatorControlProviders = GetManipulatorControlProvider(obj);
            if (null != manipulatorControlProviders)
                {
                ECInstanceList instanceList = new ECInstanceList();
                GetObjectECInstance(objectSpace, obj, instanceList);
                // With instances, each provider is asked once per instance. Without any, providers
                // are asked once with a null instance, and only if the object is resolved.
                if (instanceList.Count != 0)
                    {
                    foreach (IECInstance instance in instanceList)
                        {
                        foreach (IManipulatorControlProvider provider in manipulatorControlProviders)
                            {
                            IEnumerable<ManipulatorControl> controls = provider.GetManipulatorControls(objectSpace, objectRef, instance);
                            if (null != controls)
                                {
                                foreach (ManipulatorControl control in controls)
                                    {
                                    // The checker is created at the first control, so resolution
                                    // is checked at most once per call and only when some control
                                    // exists. Controls of an unresolved object are dropped.
                                    if (null == classLevelResolveChecker)
                                        {
                                        classLevelResolveChecker = new OneTimeResolveChecker(objectSpace, obj);
                                        }
                                    if (classLevelResolveChecker.IsResolved)
                                        {
                                        ECPropertyControl ecProperty = control as ECPropertyControl;
                                        if (null != ecProperty)
                                            {
                                            // Property controls are wired so a change sets a
                                            // command name before editing and processes
                                            // dependencies afterwards.
                                            ecProperty.BeforeChange += ecpropertyManipulator_BeforeChange;
                                            ecProperty.AfterChange += ecpropertyManipulator_AfterChange;
                                            }
                                        // A control is added only when no handler along the type
                                        // chain filters it out.
                                        if (!FilterManipulatorControl(obj, control))
                                            {
                                            control.SetCreatedFor(obj);
                                            manipulator.Add(control);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    // The instances built here are passed back to the caller together with the
                    // controls.
                    ecInstanceList.AddRange(instanceList);
                    }
                else
                    {
                    if (!objectSpace.IsObjectUnresolved (obj))
                        {
                        foreach (IManipulatorControlProvider provider in manipulatorControlProviders)
                            {
                            IEnumerable<ManipulatorControl> controls = provider.GetManipulatorControls(objectSpace, objectRef, null);
                            if (null != controls)
                                {
                                foreach (ManipulatorControl control in controls)
                                    {
                                    ECPropertyControl ecProperty = control as ECPropertyControl;
                                    if (null != ecProperty)
                                        {
                                        ecProperty.BeforeChange += ecpropertyManipulator_BeforeChange;
                                        ecProperty.AfterChange += ecpropertyManipulator_AfterChange;
                                        }
                                    if (!FilterManipulatorControl(obj, control))
                                        {
                                        control.SetCreatedFor(obj);
                                        manipulator.Add(control);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

        private void AddDefaultActions(object obj, List<InPlaceAction> inPlaceAction, IObjectSpace objectSpace, ObjectKey ecTypedKey)
            {
            // The object itself is not passed; default actions depend only on the space and the
            // key.
            DefaultActionProvider defaultActionProvider = new DefaultActionProvider();
            defaultActionProvider.GetInPlaceActionList(inPlaceAction, objectSpace, ecTypedKey);
            }

        internal void AddActionListOfObjects(object obj, List<InPlaceAction> inPlaceAction, IObjectSpace objectSpace, Bentley.RalmeNo.CadSystem.IViewLocatedObjectKeyHolder hitPath, bool includeDefaults)
            {
            // Default actions need a hit path. When an actions provider exists, hitPath is
            // dereferenced below, so it must then be non-null.
            if (includeDefaults && hitPath != null)
                {
                AddDefaultActions(obj, inPlaceAction, objectSpace, hitPath.KeyForObjectHandler);
                }

            ActionsProvider actionsProvider = GetActionControlProvider(obj);
            if (null != actionsProvider)
                {
                // Non-object-space keys always get provider actions. Object-space keys get them
                // only if the object is neither deleted nor marked for deletion.
                if (!hitPath.KeyForObjectHandler.IsObjectSpaceKey || (!objectSpace.IsObjectDeleted (hitPath.KeyForObjectHandler) && !IsMarkForDeletion (objectSpace, obj)))
                    {
                    actionsProvider.GetInPlaceActionList(inPlaceAction, objectSpace, hitPath);
                    }
                }
            }

        private static bool IsMarkForDeletion (IObjectTracker objectTracker, object obj)
            {
            PresentedObjectSubsitute subsitute = obj as PresentedObjectSubsitute;
            if (null != subsitute)
                {
                obj = subsitute.ObjectKeyObject;
                }

            return objectTracker.IsMarkForDeletion (obj);
            }

        private void AddObjectHandler(Type domainClass, ObjectHandler handler)
            {
            // The first registration for a type keeps its bucket, but every call still registers
            // the handler with ModelEntityHandlerManager.
            if (!m_handlers.ContainsKey(domainClass))
                {
                m_handlers.Add(domainClass, new HandlerBucket(handler));
                }
            ModelEntityHandlerManager.Instance.RegisterHandler(domainClass, handler);
            }

        private void ProcessDependencies()
            {
            m_sessionManager.ProcessDependencies();
            }

        private void ecpropertyManipulator_BeforeChange(object source, ValueChangeEventArgs e)
            {
            // Names the current command while a manipulator edits a property.
            Instance.SetCurrentCommandName(StringLocalizer.Instance.GetLocalizedString("ManipulatorPropertyChange"));
            }

        private void ecpropertyManipulator_AfterChange(object source, ValueChangeEventArgs e)
            {
            // After the edit, dependencies are processed and the command name is cleared.
            Instance.ProcessDependencies();
            Instance.SetCurrentCommandName(null);
            }
        #endregion // Support for friend relationships

        #region Public Classes
        /// <summary>
        /// Maps keys that are not object-space keys to objects and back. Each method returns null
        /// for keys or objects it does not handle, which lets the manager try the next registered
        /// space.
        /// </summary>
        public abstract class ObjectKeySpace
            {
            public abstract object GetObjectFromObjectKey(ObjectKey objectKey);
            public abstract ObjectKey GetObjectKeyFromObject(object obj);
            public abstract ObjectKey GetObjectKeyFromString(string stringKey);
            public abstract string GetObjectKeyAsString(ObjectKey objectKey);
            }

        #endregion // Public Classes

        #region Private Classes

        /// <summary>
        /// Holds everything registered for one type: the main handler, optional sub-handlers and
        /// the various providers. A bucket created by a provider registration has a null main
        /// handler.
        /// </summary>
        class HandlerBucket
            {
            private readonly ObjectHandler                  m_handler;
            private PropertiesProvider                      m_propertiesProvider;
            private PropertiesProvider                      m_extendedPropertiesProvider;
            private PropertiesProvider                      m_MSPropertiesProvider;
            private IManipulatorControlProvider             m_manipulatorControlProvider;
            private ActionsProvider                         m_actionsProvider;
            private List<ISubObjectHandler>                 m_subHandlers; // Instances where the declaring type is actually a superclass
            private CommandHandlerProvider                  m_commandHandlerProvider;
            private ManipulatorProvider                     m_manipulatorProvider;


            public HandlerBucket(ObjectHandler handler)
                {
                m_handler = handler;
                }

            public void SetCommandHandlerProvider(CommandHandlerProvider provider)
                {
                m_commandHandlerProvider = provider;
                }

            public void SetManipulatorProvider(ManipulatorProvider manip)
                {
                m_manipulatorProvider = manip;
                }

            public CommandHandlerProvider GetCommandHandlerProvider(object obj)
                {
                // The same provider is returned for every object of the type; obj is not
                // consulted.
                return m_commandHandlerProvider;
                }

            public IVertexManipulator GetVertexManipulator(object obj)
                {
                if (m_manipulatorProvider != null)
                    {
                    return m_manipulatorProvider.GetVertexManipulator(obj);
                    }
                return null;
                }

            /// <summary>
            /// Used in cases where the declaring type is actually a superclass.
            /// This expects a maximum of two linked nodes, so it's performance
            /// should not be too much of an issue.
            /// </summary>
            public void AddSubHandler(Type domainClass, ISubObjectHandler handler)
                {
                // A handler already in the list is ignored. New ones are also registered with
                // ModelEntityHandlerManager through an adapter.
                if (null == m_subHandlers)
                    {
                    m_subHandlers = new List<ISubObjectHandler>();
                    }

                if (m_subHandlers.Contains(handler))
                    {
                    return;
                    }

                m_subHandlers.Add(handler);
                ModelEntityHandlerManager.Instance.RegisterSubHandler(domainClass, new SubModelEntityHandlerAdapter(handler));
                }

            /// <summary>
            /// Gets the primary ObjectHandler for the class the bucket is registered to
            /// </summary>
            public ObjectHandler MainHandler
                {
                // The handler passed at construction, which is null for buckets created by
                // provider registration.
                get { return m_handler; }
                }            

            public ObjectHandler GetObjectHandler(object obj)
                {
                // Sub-handlers are asked in registration order, and the first non-null handler
                // wins. The main handler is the fallback.
                ObjectHandler ret = null;
                if (null != m_subHandlers)
                    {
                    foreach (ISubObjectHandler subHandler in m_subHandlers)
                        {
                        ObjectHandler handlerFound = subHandler.GetSubHandlerForObject(obj);
                        if (null != handlerFound)
                            {
                            ret = handlerFound;
                            break;
                            }
                        }
                    }
                if (null == ret)
                    {
                    ret = m_handler;
                    }

                return ret;
                }

            public IDisplayHandler GetDisplayHandler(object obj)
                {
                // Display handlers are returned even when the handler's command is unavailable,
                // unlike draw and draw-cut handlers.
                ObjectHandler objHandler = GetObjectHandler(obj);
                if (null == objHandler)
                    {
                    return null;
                    }
            
                return objHandler.DisplayHandler;
                }
            public IDrawHandler GetDrawHandler(object obj)
                {
                ObjectHandler objHandler = GetObjectHandler(obj);
                if (null == objHandler)
                    {
                    return null;
                    }
                // An unavailable command means no draw handler, so the object is not drawn.
                if (!objHandler.IsCommandAvailable)
                    {
                    return null;
                    }
                return objHandler.DrawHandler;
                }
            public IDrawCutHandler GetDrawCutHandler(object obj)
                {
                ObjectHandler objHandler = GetObjectHandler(obj);
                if (null == objHandler)
                    {
                    return null;
                    }
                if (!objHandler.IsCommandAvailable)
                    {
                    return null;
                    }
                return objHandler.DrawCutHandler;
                }

            public ActionsProvider ActionControlProvider
                {
                get
                    {
                    return m_actionsProvider;
                    }
                set
                    {
                    m_actionsProvider = value;
                    }
                }

            public PropertiesProvider PropertiesProvider
                {
                get
                    {
                    return m_propertiesProvider;
                    }
                set
                    {
                    m_propertiesProvider = value;
                    }
                }

            public PropertiesProvider ExtendedPropertiesProvider
                {
                get
                    {
                    return m_extendedPropertiesProvider;
                    }
                set
                    {
                    m_extendedPropertiesProvider = value;
                    }
                }

            public PropertiesProvider MSPropertiesProvider
                {
                get
                    {
                    return m_MSPropertiesProvider;
                    }
                set
                    {
                    m_MSPropertiesProvider = value;
                    }
                }

            public IManipulatorControlProvider ManipulatorControlProvider
                {
                get
                    {
                    return m_manipulatorControlProvider;
                    }
                set
                    {
                    m_manipulatorControlProvider = value;
                    }
                }
            /// <summary>
            /// Lets an ISubObjectHandler serve as an ISubModelEntityHandler by forwarding each
            /// lookup to it.
            /// </summary>
            private class SubModelEntityHandlerAdapter : ISubModelEntityHandler
                {
                private ISubObjectHandler m_innerHhandler;

                ModelEntityHandler ISubModelEntityHandler.GetSubHandlerForObject(object obj)
                    {
                    return m_innerHhandler.GetSubHandlerForObject(obj);
                    }

                public SubModelEntityHandlerAdapter(ISubObjectHandler handler)
                    {
                    m_innerHhandler = handler;
                    }
                }
            }

        /// <summary>
        /// Integer codes held in the PropertyType attribute property. CopyFormattingFlag acts only
        /// on DistanceAlong and Station.
        /// </summary>
        enum CustomPropertyTypes
            {
            Slope = 1,
            DistanceAlong = 2,
            Velocity = 3,
            Distance = 4,
            Station = 5,
            Ratio = 6,
            }

        /// <summary>
        /// Key space in which a System.Type is its own key. Its string form is the
        /// assembly-qualified name, and keys are parsed back with Type.GetType without throwing, so
        /// unknown names yield null.
        /// </summary>
        class TypeKeyObjectSpace : ObjectKeySpace
            {
            public override object GetObjectFromObjectKey(ObjectKey objectKey)
                {
                TypeKey typeKey = objectKey as TypeKey;
                if (typeKey == null)
                    {
                    return null;
                    }
                return typeKey.T;
                }
            public override string GetObjectKeyAsString(ObjectKey objectKey)
                {
                TypeKey typeKey = objectKey as TypeKey;
                if (typeKey == null)
                    {
                    return null;
                    }
                return typeKey.T.AssemblyQualifiedName;
                }
            public override ObjectKey GetObjectKeyFromObject(object obj)
                {
                Type type = obj as Type;
                if (null != type)
                    {
                    return new TypeKey(type);
                    }
                return null;
                }
            public override ObjectKey GetObjectKeyFromString(string stringKey)
                {
                Type type = Type.GetType(stringKey, false);
                if (null != type)
                    {
                    return new TypeKey(type);
                    }
                return null;
                }

            /// <summary>
            /// Equality and hashing use the type's FullName text. Two keys for the same type are
            /// equal, and a TypeKey also equals any object whose ToString gives the same full name.
            /// </summary>
            class TypeKey : ObjectKey
                {
                private Type m_t;
                public Type T
                    {
                    get
                        {
                        return m_t;
                        }
                    set
                        {
                        m_t = value;
                        }
                    }
                public TypeKey(Type t)
                    {
                    m_t = t;
                    }
                public override string ToString()
                    {
                    return T.FullName;
                    }
                public override bool Equals(object obj)
                    {
                    return this.ToString().Equals(obj.ToString());
                    }

                public override int GetHashCode()
                    {
                    return this.ToString().GetHashCode();
                    }
                }
            }

        /// <summary>
        /// Relationship class whose source and target constraints cache SupportsClass answers.
        /// IsExplicit is true only when neither end has class keys.
        /// </summary>
        internal class PresentationRelationshipClass : ECRelationshipClass
            {
            PresentationRelationshipConstraint m_source;
            PresentationRelationshipConstraint m_target;
            public PresentationRelationshipClass(string name)
                : base(name)
                {
                m_source = new PresentationRelationshipConstraint(this, false);
                m_target = new PresentationRelationshipConstraint(this, true);
                }
            public override IECRelationshipConstraint Source
                {
                get
                    {
                    return m_source;
                    }
                }

            public override IECRelationshipConstraint Target
                {
                get
                    {
                    return m_target;
                    }
                }

            public override Boolean IsExplicit
                {
                get
                    {
                    return (!m_source.HasClassKeys() && !m_target.HasClassKeys());
                    }
                }

            /// <summary>
            /// This RelationshipConstraint subclass overrides the logic in SupportsClass for use by the Presentation process
            /// </summary>
            private class PresentationRelationshipConstraint : ECRelationshipConstraint
                {
                /// <summary>
                /// Answers are cached per class for the life of the constraint, so each class is
                /// checked by the base logic once.
                /// </summary>
                private Dictionary<IECClass, bool> m_classSupported = new Dictionary<IECClass, bool>();
                public PresentationRelationshipConstraint(IECRelationshipClass ecClass, bool isTarget)
                    : base(ecClass, isTarget)
                    {
                    }
                public override bool SupportsClass(IECClass ecClass)
                    {
                    bool supported;
                    if (!m_classSupported.TryGetValue(ecClass, out supported))
                        {
                        supported = base.SupportsClass(ecClass);
                        m_classSupported.Add(ecClass, supported);
                        }
                    return supported;
                    }
                }
            }

        /// <summary>
        /// Key under which an instance's associated object space is stored among its named values.
        /// </summary>
        [KeyName ("BCOP.ObjectSpace")]
        private class ObjectSpaceAccessor : NamedValueAccessor<ObjectSpaceAccessor, IObjectSpace>
            {
            }

        /// <summary>
        /// Key under which the event-linked flag is stored among an instance's named values.
        /// </summary>
        [KeyName ("BCPE.EventLinked")]
        private class EventLinkedAccessor : NamedValueAccessor<EventLinkedAccessor, bool>
            {
            }

        /// <summary>
        /// Builds the in-place action list for the object behind a located key. Default and
        /// provider actions are added first, friends' actions next, and the handler may then modify
        /// the whole list. An unavailable handler command yields an empty list.
        /// </summary>
        class LocalActionProvider
            {
            private ObjectHandlerManager m_objectHandlerManager;
            private readonly IObjectSpace m_objectSpace;
            private readonly Bentley.RalmeNo.CadSystem.IViewLocatedObjectKeyHolder m_objectKeyHolder;
            public LocalActionProvider(ObjectHandlerManager objectHandlerManager, IObjectSpace objectSpace, Bentley.RalmeNo.CadSystem.IViewLocatedObjectKeyHolder objectKeyHolder)
                {
                m_objectHandlerManager = objectHandlerManager;
                m_objectSpace = objectSpace;
                m_objectKeyHolder = objectKeyHolder;
                }

            public IList<InPlaceAction> DoCreateActionList()
                {
                List<InPlaceAction> inPlaceAction = new List<InPlaceAction>();
                if (null != m_objectKeyHolder)
                    {
                    object mainObject = m_objectHandlerManager.GetObjectFromObjectKey(m_objectSpace, m_objectKeyHolder.KeyForObjectHandler);
                    if (null != mainObject)
                        {
                        ObjectHandler objectHandler = m_objectHandlerManager.GetObjectHandler(mainObject);
                        if (null != objectHandler)
                            {
                            if (!objectHandler.IsCommandAvailable)
                                {
                                return inPlaceAction;
                                }
                            m_objectHandlerManager.AddActionListOfObjects(mainObject, inPlaceAction, m_objectSpace, m_objectKeyHolder, true);
                            FriendsManager.GetInstance().AddActionListOfFriends(m_objectSpace, mainObject, m_objectKeyHolder.ViewRotation, inPlaceAction);
                            objectHandler.ModifyActionList(inPlaceAction, m_objectSpace, mainObject);
                            }
                        }
                    }

                return inPlaceAction;
                }
            }

        /// <summary>
        /// Evaluates IsResolved once at construction and returns that same answer afterwards.
        /// </summary>
        internal class OneTimeResolveChecker
            {
            private readonly bool m_IsResolved;
            public OneTimeResolveChecker(IObjectSpace objectSpace, object obj)
                {
                m_IsResolved = ObjectHandlerManager.Instance.IsResolved(objectSpace, obj);
                }

            public bool IsResolved
                {
                get
                    {
                    return m_IsResolved;
                    }
                }
            }
        #endregion

        internal bool IsResolved(IObjectSpace objectSpace, object obj)
            {
            if (null != objectSpace)
                {
                PresentedObjectSubsitute subsitute = obj as PresentedObjectSubsitute;
                if (null != subsitute)
                    {
                    obj = subsitute.ObjectKeyObject;
                    }
                else if (null != m_objectKeySpaces)
                    {
                    foreach (ObjectKeySpace keySpace in m_objectKeySpaces)
                        {
                        if (null != keySpace.GetObjectKeyFromObject(obj))
                            {
                            return true;
                            }
                        }
                    }

                if (objectSpace.IsObjectUnresolved(obj))
                    {
                    return false;
                    }
                }
            return true;
            }

        /// <summary>
        /// Return true to leave the object out of DrawTransients.
        /// </summary>
        public delegate bool DrawTransientFilterOutDelegate (object obj);
        }
    }
