/*
 * Builds an in-memory ECSchema of custom attribute classes on first use and registers itself with
 * ECObjects as a schema locater for it. GetInstance creates the single factory, reads Schema to
 * force the schema into existence, and then registers the factory. The Schema getter creates the
 * ECSchema and adds the extension classes by reading their getters. Each extension-class getter
 * creates its ECClass once, flags it as a custom attribute and domain class, adds typed properties
 * named by the string constants, and caches it in a field. LocateSchema answers lookups by name
 * alone and returns that same cached schema.
 */
using System;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using System.Diagnostics.CodeAnalysis;
using Bentley.RalmeNo.Objects.Engine;
using b = Bentley.RalmeNo.Objects;
using Bentley.Collections;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Data;
using Bentley.RalmeNo;

namespace Bentley.RalmeNo.Objects
{
    using ECObjects = Bentley.ECObjects.ECObjects;

    /// <summary>
    /// Factory class yielding and holding the custom attribute schema.
    /// </summary>
    public class SchemaFactory : IECSchemaLocater
    {
        #region The schema's name and version

        /// <summary>
        /// Holds the one factory instance; it stays null until GetInstance is first called and is
        /// never reassigned afterwards.
        /// </summary>
        private static SchemaFactory s_instance;
        /// <summary>
        /// Holds the cached schema; it stays null until the Schema getter first runs, and that
        /// getter and LocateSchema both reuse it after that.
        /// </summary>
        private IECSchema m_schema;
        #endregion

        #region The Custom Attribute Class names and the Custom Attribute Property names
        /// <summary>
        /// The five CUSTOMATTRCLASS_ constants name the extension classes built below, and the
        /// CUSTOMATTR_ constants name properties inside them. The property names are the string
        /// values, not the identifiers: CUSTOMATTR_AssociatedString yields a property named
        /// HasProperties, and CUSTOMATTR_IsOwningElement one named IsOwningElementClass. Code that
        /// reads these attributes should therefore use the constants.
        /// </summary>
        public const string CUSTOMATTRCLASS_SchemaExtension = "SchemaExtension";
        public const string CUSTOMATTR_SchemaRevision = "SchemaRevision";
        public const string CUSTOMATTR_SchemaSubrevision = "SchemaSubRevision";
        public const string CUSTOMATTR_SchemaDate = "SchemaDate";
        public const string CUSTOMATTR_DllVersionNo = "DllVersionNumber";
        public const string CUSTOMATTR_VersionString = "VersionName";
        public const string CUSTOMATTR_ProductExe = "ProductExe";
        public const string CUSTOMATTRCLASS_RelationshipConstraintExtension = "RelationshipConstraintExtension";
        public const string CUSTOMATTRCLASS_ClassExtension = "ClassExtension";
        public const string CUSTOMATTRCLASS_RelationshipClassExtension = "RelationshipClassExtension";
        public const string CUSTOMATTRCLASS_PropertyExtension = "PropertyExtension";
        public const string CUSTOMATTR_IsMandatory = "IsMandatory";
        public const string CUSTOMATTR_IsReadOnly = "IsReadOnly";
        public const string CUSTOMATTR_IsObsolete = "IsObsolete";
        public const string CUSTOMATTR_IsNotMandatory = "IsNotMandatory";
        public const string CUSTOMATTR_NoChangePropagationToParent = "NoChangePropagationToParent";
        public const string CUSTOMATTR_NoPersistChangePropagation = "NoPersistChangePropagation";
        public const string CUSTOMATTR_NoDeleteChangePropagation = "NoDeleteChangePropagation";
        public const string CUSTOMATTR_NoReferenceModificationPropagation = "NoReferenceModificationPropagation";
        public const string CUSTOMATTR_ForceReferenceRelationshipChange = "ForceReferenceRelationshipChange";
        public const string CUSTOMATTR_ForceDeepCopy = "ForceDeepCopy";
        public const string CUSTOMATTR_GraphicHierarchy = "GraphicHierarchy";
        public const string CUSTOMATTR_PickHierarchyStop = "PickHierarchyStop";
        public const string CUSTOMATTR_PickHierarchyHide = "PickHierarchyHide";
        public const string CUSTOMATTR_AssociatedString = "HasProperties";
        public const string CUSTOMATTR_SameElement = "SameElement";
        public const string CUSTOMATTR_SameModel = "SameModel";
        public const string CUSTOMATTR_SameFile = "SameFile";
        public const string CUSTOMATTR_PersistChangesPropagationOnNewChildOnly = "PersistChangesPropagationOnNewChildOnly";
        public const string CUSTOMATTR_CanReferenceAnotherModel = "CanReferenceAnotherModel";
        public const string CUSTOMATTR_CanReferenceNative = "CanReferenceNative";
        public const string CUSTOMATTR_ForceTraverse = "ForceTraverse";
        public const string CUSTOMATTR_IsDependencyPresentation = "IsDependencyPresentation";
        public const string CUSTOMATTR_IsDependentOnReferenceAttachment = "IsDependentOnReferenceAttachment";
        public const string CUSTOMATTR_IsDependencyTarget = "IsDependencyTarget";
        public const string CUSTOMATTR_IsSelectedDependencyTargetSchemaName = "IsSelectedDependencyTargetSchemaName";
        public const string CUSTOMATTR_IsSelectedDependencyTargetRelationName = "IsSelectedDependencyTargetRelationName";
        public const string CUSTOMATTR_IsSelectedDependencyTargetDirection = "IsSelectedDependencyTargetDirection";
        public const string CUSTOMATTR_IsChangeSubstitute = "IsChangeSubstitute";
        public const string CUSTOMATTR_CanBeUnresolved = "CanBeUnresolved";
        public const string CUSTOMATTR_ReferenceCanHaveUnresolved = "ReferenceCanHaveUnresolved";
        /// <summary>
        /// IsImplicit is added to two classes, ClassExtension and RelationshipClassExtension, so
        /// each gets its own boolean property with this name.
        /// </summary>
        public const string CUSTOMATTR_IsImplicit = "IsImplicit";
        public const string CUSTOMATTR_IsImplicitBase = "IsImplicitBase";
        public const string CUSTOMATTR_CanBeNative = "CanBeNative";
        public const string CUSTOMATTR_IsDependency = "IsDependency";
        public const string CUSTOMATTR_IsDependencyForwarder = "IsDependencyForwarder";
        public const string CUSTOMATTR_IsDependencyHierarchy = "IsDependencyHierarchy";
        public const string CUSTOMATTR_IgnoreUnresolvedCheck = "IgnoreUnresolvedCheck";
        public const string CUSTOMATTR_CLRClass = "CLRClass";
        public const string CUSTOMATTR_IsGraphic = "IsGraphic";
        public const string CUSTOMATTR_IsClass3d = "IsClass3d";
        public const string CUSTOMATTR_IsModel = "IsModel";
        public const string CUSTOMATTR_IsGraphicHierarchyPath = "IsGraphicHierachyPath";
        public const string CUSTOMATTR_IsOwningElement = "IsOwningElementClass";
        #endregion

        #region The CustomAttribute classes
        /// <summary>
        /// ECClass for holding the schema's ECCustomAttributes.
        /// </summary>
        private ECClass m_ecSchemaConstraintExtensionClass;
        /// <summary>
        /// ECClass for holding the DgaRelationshipConstraint's ECCustomAttributes.
        /// </summary>
        private ECClass m_ecRelationshipConstraintExtensionClass;
        /// <summary>
        /// ECClass for holding the DgaClass' ECCustomAttributes.
        /// </summary>
        private ECClass m_ecClassExtensionClass;
        /// <summary>
        /// ECClass for holding the DgaRelationshipClass' ECCustomAttributes.
        /// </summary>
        private ECClass m_ecRelationshipClassExtensionClass;
        /// <summary>
        /// ECClass for holding the DgaProperty' ECCustomAttributes.
        /// </summary>
        private ECClass m_ecPropertyExtensionClass;
        #endregion

        /// <summary>
        /// Private constructor - singleton pattern.
        /// </summary>
        private SchemaFactory()
        {
        }

        /// <summary>
        /// Singleton get method.
        /// </summary>
        /// <returns></returns>
        public static SchemaFactory GetInstance()
        {
            // Creation and registration run only on this first path, so later calls return the
            // existing instance without registering it with ECObjects again.
            if (s_instance == null)
            {
                // The Schema read just below builds the schema before AddSchemaLocater runs, so
                // the schema already exists once the factory is registered as a locater.
                s_instance = new SchemaFactory();
                // auto create schema
                IECSchema dummy = s_instance.Schema;
                // tell ECObjects to use us as SchemaLocater
                ECObjects.AddSchemaLocater(s_instance);
            }
            return s_instance;
        }

        /// <summary>
        /// Returns the custom attribute schema. This method creates the schema on first usage.
        /// </summary>
        /// <value>>The custom attribute schema.</value>
        public IECSchema Schema
        {
            get
            {
                // The schema is built once. Later reads return the same object, which LocateSchema
                // also hands out.
                if (m_schema == null)
                {
                    // The name passed here is what LocateSchema compares against; the major and
                    // minor version come from CifSchemaConsts and are not checked during lookup.
                    m_schema = new ECSchema (CifSchemaConsts.CustomAttributeSchemaName, CifSchemaConsts.CustomAttributeVersionMajor, CifSchemaConsts.CustomAttributeVersionMinor, "bco");
                    ECHelpers.SetBentleySchemaCustomAttributes (m_schema, true, false);
                    // Adding classes after the schema-level attributes are set means the schema's
                    // class content is fixed by what AddCustomAttributesClasses puts in it.
                    AddCustomAttributesClasses(m_schema);
                }

                return m_schema;
            }
        }

        /// <summary>
        /// Bentley specific custom attributes
        /// </summary>
        /// <param name="schema"></param>
        private void AddCustomAttributesClasses(IECSchema schema)
        {
            // Each getter builds its class on first read, so these calls create the four classes
            // in the order listed. A getter read earlier has already cached its class, and that
            // cached object is what gets passed here. ECRelationshipClassExtensionClass is not
            // added here; it is built only when its own getter is read.
            schema.AddClass(ECSchemaExtensionClass);
            schema.AddClass(ECRelationshipConstraintExtensionClass);
            schema.AddClass(ECClassExtensionClass);
            schema.AddClass(ECPropertyExtensionClass);
        }

        /// <summary>
        /// Returns the ECClass holding the ExtendedProperties for an ECSchema.
        /// </summary>
        /// <value>>The ECClass holding the ExtendedProperties for a ECCClass.</value>
        public ECClass ECSchemaExtensionClass
        {
            get
            {
                // The class is built once and cached. It has six properties: two integers for
                // revision and subrevision, one date-time, and three strings for DLL version,
                // version name and product executable.
                if (m_ecSchemaConstraintExtensionClass == null)
                {
                    m_ecSchemaConstraintExtensionClass = new ECClass(CUSTOMATTRCLASS_SchemaExtension);
                    // Every extension class in this factory sets IsCustomAttribute and
                    // IsDomainClass to true before adding its properties.
                    m_ecSchemaConstraintExtensionClass.IsCustomAttribute = true;
                    m_ecSchemaConstraintExtensionClass.IsDomainClass = true;
                    m_ecSchemaConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_SchemaRevision, ECObjects.IntegerType));
                    m_ecSchemaConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_SchemaSubrevision, ECObjects.IntegerType));
                    m_ecSchemaConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_SchemaDate, ECObjects.DateTimeType));
                    m_ecSchemaConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_DllVersionNo, ECObjects.StringType));
                    m_ecSchemaConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_VersionString, ECObjects.StringType));
                    m_ecSchemaConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_ProductExe, ECObjects.StringType));
                }
                return m_ecSchemaConstraintExtensionClass;
            }
        }

        /// <summary>
        /// Returns the ECClass holding the ExtendedProperties for an ECRelationshipConstraint.
        /// </summary>
        /// <value>>The ECClass holding the ExtendedProperties for a ECClass.</value>
        public ECClass ECRelationshipConstraintExtensionClass
        {
            get
            {
                // This is the largest class, with 33 properties: 29 booleans, two strings naming a
                // selected dependency target's relationship and schema, and two integers.
                if (m_ecRelationshipConstraintExtensionClass == null)
                {
                    m_ecRelationshipConstraintExtensionClass = new ECClass(CUSTOMATTRCLASS_RelationshipConstraintExtension);
                    m_ecRelationshipConstraintExtensionClass.IsCustomAttribute = true;
                    m_ecRelationshipConstraintExtensionClass.IsDomainClass = true;
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_GraphicHierarchy, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_PickHierarchyStop, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_PickHierarchyHide, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_IsMandatory, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_IsReadOnly, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_IsNotMandatory, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_NoChangePropagationToParent, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_NoPersistChangePropagation, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_NoReferenceModificationPropagation, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_ForceReferenceRelationshipChange, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_ForceDeepCopy, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_SameElement, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_SameModel, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_SameFile, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_PersistChangesPropagationOnNewChildOnly, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_NoDeleteChangePropagation, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_CanReferenceAnotherModel, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_CanReferenceNative, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_ForceTraverse, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_IsSelectedDependencyTargetRelationName, ECObjects.StringType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_IsSelectedDependencyTargetSchemaName, ECObjects.StringType));
                    // Direction and IsDependencyTarget are typed as integers, not booleans, so a
                    // reader of an attribute instance gets integer values for both despite the Is
                    // prefix.
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty (CUSTOMATTR_IsSelectedDependencyTargetDirection, ECObjects.IntegerType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_IsDependencyTarget, ECObjects.IntegerType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_IsDependencyPresentation, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_IgnoreUnresolvedCheck, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_IsDependency, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_IsDependencyForwarder, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_IsDependencyHierarchy, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_IsChangeSubstitute, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_CanBeUnresolved, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_ReferenceCanHaveUnresolved, ECObjects.BooleanType));
                    // The stored property name here is HasProperties, taken from the constant's
                    // value, and it is boolean.
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_AssociatedString, ECObjects.BooleanType));
                    m_ecRelationshipConstraintExtensionClass.Add(new ECProperty(CUSTOMATTR_IsDependentOnReferenceAttachment, ECObjects.BooleanType));
                }
                return m_ecRelationshipConstraintExtensionClass;
            }
        }

        /// <summary>
        /// Returns the ECClass holding the ExtendedProperties for an ECClass.
        /// </summary>
        /// <value>>The ECClass holding the ExtendedProperties for a ECClass.</value>
        public ECClass ECClassExtensionClass
        {
            get
            {
                // The class is built once and cached; CLRClass is its only string property and the
                // other nine properties are booleans.
                if (m_ecClassExtensionClass == null)
                {
                    m_ecClassExtensionClass = new ECClass(CUSTOMATTRCLASS_ClassExtension);
                    m_ecClassExtensionClass.IsCustomAttribute = true;
                    m_ecClassExtensionClass.IsDomainClass = true;
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_CLRClass, ECObjects.StringType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsGraphic, ECObjects.BooleanType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsClass3d, ECObjects.BooleanType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsOwningElement, ECObjects.BooleanType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsGraphicHierarchyPath, ECObjects.BooleanType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsModel, ECObjects.BooleanType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsImplicit, ECObjects.BooleanType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsImplicitBase, ECObjects.BooleanType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_CanBeNative, ECObjects.BooleanType));
                    m_ecClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsObsolete, ECObjects.BooleanType));
                }
                return m_ecClassExtensionClass;
            }
        }

        /// <summary>
        /// Returns the ECClass holding the ExtendedProperties for an ECRelationshipClass.
        /// </summary>
        /// <value>>The ECClass holding the ExtendedProperties for a ECRelationshipClass.</value>
        public ECClass ECRelationshipClassExtensionClass
        {
            get
            {
                // The class is built once and holds a single boolean IsImplicit property. Because
                // the Schema getter never adds it, it is not part of the located schema.
                if (m_ecRelationshipClassExtensionClass == null)
                {
                    m_ecRelationshipClassExtensionClass = new ECClass(CUSTOMATTRCLASS_RelationshipClassExtension);
                    m_ecRelationshipClassExtensionClass.IsCustomAttribute = true;
                    m_ecRelationshipClassExtensionClass.IsDomainClass = true;
                    m_ecRelationshipClassExtensionClass.Add(new ECProperty (CUSTOMATTR_IsImplicit, ECObjects.BooleanType));
                }
                return m_ecRelationshipClassExtensionClass;
            }
        }

        /// <summary>
        /// Returns the ECClass holding the ExtendedProperties for an ECProperty.
        /// </summary>
        /// <value>>The ECClass holding the ExtendedProperties for a ECProperty.</value>
        public ECClass ECPropertyExtensionClass
        {
            get
            {
                // Its single string property is named by the literal CLRPropertyField, not by one
                // of the constants above, so renaming the constants does not affect it.
                if (m_ecPropertyExtensionClass == null)
                {
                    m_ecPropertyExtensionClass = new ECClass(CUSTOMATTRCLASS_PropertyExtension);
                    m_ecPropertyExtensionClass.IsCustomAttribute = true;
                    m_ecPropertyExtensionClass.IsDomainClass = true;
                    m_ecPropertyExtensionClass.Add(new ECProperty ("CLRPropertyField", ECObjects.StringType));
                }
                return m_ecPropertyExtensionClass;
            }
        }

        #region IECSchemaLocater Members / BSI specific helper methods / SchemaLocater methods

        /// <summary>
        /// Returns the fixed priority 1002 for any context.
        /// </summary>
        int IECSchemaLocater.GetPriority(object context)
        {
            return 1002;
        }
        
        /// <summary>
        /// Matches on schema name only: versionMajor, versionMinor, matchType, parentSchema and
        /// context are ignored. Any requested version of this name therefore receives the one
        /// cached schema.
        /// </summary>
        IECSchema IECSchemaLocater.LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
        {
            // Reading Schema here builds the schema if it does not exist yet, so a lookup through
            // ECObjects can itself trigger construction.
            if (schemaName == Schema.Name)
            {
                return this.Schema;
            }

            // This locater returns null for any other schema name.
            return null;
        }

        #endregion
    }
}
