/*
 * Builds and annotates ECObjects schema elements for the object layer. It adds lightweight
 * properties, creates relationship classes with preset custom attributes, sets and reads flags on
 * classes, relationship classes and their constraint ends, records schema revision data and writes
 * schemas to XML files. Setters fetch the existing attribute instance or create one, change one
 * value and store it back, so repeated calls accumulate. Relationship classes made by
 * CreateRelationship get a class extension and a fully populated constraint extension on both
 * ends, and most constraint readers cast those stored values directly, so they expect constraints
 * built that way. Many directed readers cache their answer on the relationship class through
 * NamedValueAccessor on first use, so flags must be set before the first query. A single static
 * change listener can be registered and is notified through CallListener.
 */
using Bentley.Collections;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Standards;
using Bentley.ECObjects.Transformation;
using Bentley.ECObjects.UI;
using Bentley.ECObjects.XML;
using Bentley.PowerPlatform;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Bentley.RalmeNo.Objects
    {
    public static class ECHelpers
        {
        /// <summary>
        /// Single process-wide listener. Register overwrites it, and CallListener skips
        /// notification while it is null.
        /// </summary>
        private static PersistencyChangeListener s_changeListener;
        /// <summary>
        /// Name of the string property that SetRelationshipSourceIsNamed or
        /// SetRelationshipSourceHasProperties adds to a relationship class. Whether the instance's
        /// class declares it is what TryGetRelationshipSourceAssociatedString tests, and
        /// IsSourceNamed and HasSourceProperties look it up by this name.
        /// </summary>
        private const string SourceAssociatedStringPropertyName = "MySourceNameIs";
        /// <summary>
        /// Target-end counterpart of the source name above. It is added by the two target setters
        /// and looked up by IsTargetNamed, HasTargetProperties and the target associated-string
        /// accessors.
        /// </summary>
        private const string TargetAssociatedStringPropertyName = "MyTargetNameIs";

        /// <summary>
        /// Kind of associated string kept on one relationship end. Only the HasProperties bool is
        /// persisted. SetAssociatedPropertyType therefore writes false for both None and Name, and
        /// GetAssociatedPropertyType returns None only when the property carries no extension
        /// attribute at all.
        /// </summary>
        private enum AssociatedStringType
            {
            None,
            Name,
            Properties
            }

        /// <summary>
        /// Value held in the constraint extension's IsDependencyTarget slot. CreateRelationship
        /// writes None, and the two dependency-target setters write Standard or
        /// SelectedPropagation. IsDependencyTarget and IsSelectedPropagationDependencyTarget cast
        /// the stored value back to this type and compare it.
        /// </summary>
        private enum TargetRelationshipType
            {
            None,
            Standard,
            SelectedPropagation
            }

        /// <summary>
        /// Replaces any previously registered listener. Passing null turns notification off,
        /// because CallListener tests for null.
        /// </summary>
        public static void Register(PersistencyChangeListener listener)
            {
            s_changeListener = listener;
            }

        /// <summary>
        /// Forwards the objects space and change set to the registered listener only when one
        /// exists, so callers can invoke this unconditionally. With no listener the changes are
        /// dropped.
        /// </summary>
        internal static void CallListener(IObjectSpace objectSpace, IEnumerable<ObjectChangeInfo> changes)
            {
            if (s_changeListener != null)
                s_changeListener.OnChanges(objectSpace, changes);
            }

        /// <summary>
        /// Creates a lightweight property, gives it its pane category, priority and display label,
        /// then adds it to ecClass. The property is returned so the longer overload can keep
        /// configuring it. Every overload adds the property to the class, so calling two of them
        /// with the same name on one class adds it twice.
        /// </summary>
        public static LightweightProperty AddProperty(IECClass ecClass, string name, IECLightweightType type,
                                                      object propertyData, IECInstance category, int priority,
                                                      string displayLabel)
            {
            var lwProp = new LightweightProperty(name, type, propertyData);
            ECPropertyPane.SetCategory(lwProp, category);
            ECPropertyPane.SetPriority(lwProp, priority);
            lwProp.DisplayLabel = displayLabel;
            ecClass.Add(lwProp);

            return lwProp;
            }

        /// <summary>
        /// Same steps as the seven-argument overload with a hide flag. When hide is true the
        /// property is marked hidden in the pane before being added to the class. When hide is
        /// false the result matches the seven-argument overload exactly.
        /// </summary>
        public static LightweightProperty AddProperty(IECClass ecClass, string name, IECLightweightType type,
                                                      object propertyData, IECInstance category, int priority,
                                                      string displayLabel, bool hide)
            {
            var lwProp = new LightweightProperty(name, type, propertyData);
            ECPropertyPane.SetCategory(lwProp, category);
            ECPropertyPane.SetPriority(lwProp, priority);
            lwProp.DisplayLabel = displayLabel;

            if (hide)
                ECPropertyPane.HideProperty(lwProp);

            ecClass.Add(lwProp);

            return lwProp;
            }


        /// <summary>
        /// Delegates to the seven-argument overload, which already adds the property to the class
        /// and returns it. It then attaches displayStrings and standardValues to that returned
        /// property as a standard integer value list.
        /// </summary>
        public static LightweightProperty AddProperty(IECClass ecClass, string name, IECLightweightType type,
                                                      object propertyData, IECInstance category, int priority,
                                                      string displayLabel, bool mustBefromList,
                                                      string[] displayStrings, int[] standardValues)
            {
            var lwProp = AddProperty(ecClass, name, type, propertyData, category, priority, displayLabel);
            ECPropertyPane.SetStandardIntValues(lwProp, true, displayStrings, standardValues);
            return lwProp;
            }

        /// <summary>
        /// Creates a relationship class that belongs to no schema yet; AddRelationship and
        /// AddImplicitRelationship add it to one. Class-level attributes come first, then each end
        /// gets its classes, a cardinality and a default constraint extension. Cardinality
        /// collapses to two cases: Cardinality.Unbounded becomes ZeroN and any other value becomes
        /// ZeroOne. The lower bound is therefore always zero, and one is the only finite upper
        /// limit expressible.
        /// </summary>
        public static ECRelationshipClass CreateRelationship(string relName, StrengthType strength,
                                                             IECClass sourceClass, Cardinality sourceCardinality,
                                                             IECClass[] targetClasses, Cardinality targetCardinality)
            {
            var ecRel = new ECRelationshipClass(relName);
            SetRelationshipAttributes(ecRel);

            ecRel.Source.AddClass(sourceClass);
            // Example: sourceCardinality Unbounded gives the source end 0..N. Any other
            // Cardinality value gives 0..1, and the SameElement, SameModel and SameFile setters
            // below accept only that second case.
            ecRel.Source.Cardinality = sourceCardinality == Cardinality.Unbounded
                                           ? new RelationshipCardinality(StandardCardinality.ZeroN)
                                           : new RelationshipCardinality(StandardCardinality.ZeroOne);
            // Runs after this end's classes and cardinality are set. It writes false, None or
            // empty into every constraint slot the readers cast, so those readers find a value on
            // ends created here.
            SetRelationshipConstraintAttributes(ecRel.Source);

            // Target classes are added in array order. An empty array leaves the target end with
            // no classes, because nothing here checks the count.
            foreach (var ecClass in targetClasses)
                ecRel.Target.AddClass(ecClass);
            ecRel.Target.Cardinality = targetCardinality == Cardinality.Unbounded
                                           ? new RelationshipCardinality(StandardCardinality.ZeroN)
                                           : new RelationshipCardinality(StandardCardinality.ZeroOne);
            SetRelationshipConstraintAttributes(ecRel.Target);

            // Strength is set last. StrengthDirection keeps its default unless a caller such as
            // the backward AddRelationship overload changes it afterwards.
            ecRel.Strength = strength;

            return ecRel;
            }

        /// <summary>
        /// Same construction as the single-source overload, except that the new class is created as
        /// a subclass of baseClass. Attributes and cardinalities are set on the new class with the
        /// same two-case cardinality rule.
        /// </summary>
        public static ECRelationshipClass CreateRelationship(string relName, IECRelationshipClass baseClass, StrengthType strength,
                                                             IECClass sourceClass, Cardinality sourceCardinality,
                                                             IECClass[] targetClasses, Cardinality targetCardinality)
            {
            var ecRel = new ECRelationshipClass(relName, baseClass);
            SetRelationshipAttributes(ecRel);

            ecRel.Source.AddClass(sourceClass);
            ecRel.Source.Cardinality = sourceCardinality == Cardinality.Unbounded
                                           ? new RelationshipCardinality(StandardCardinality.ZeroN)
                                           : new RelationshipCardinality(StandardCardinality.ZeroOne);
            SetRelationshipConstraintAttributes(ecRel.Source);

            foreach (var ecClass in targetClasses)
                ecRel.Target.AddClass(ecClass);
            ecRel.Target.Cardinality = targetCardinality == Cardinality.Unbounded
                                           ? new RelationshipCardinality(StandardCardinality.ZeroN)
                                           : new RelationshipCardinality(StandardCardinality.ZeroOne);
            SetRelationshipConstraintAttributes(ecRel.Target);

            ecRel.Strength = strength;

            return ecRel;
            }

        /// <summary>
        /// Mirror overload with several source classes and one target class. It uses the same
        /// attribute defaults and the same Unbounded-or-ZeroOne cardinality rule on both ends.
        /// </summary>
        public static ECRelationshipClass CreateRelationship(string relName, StrengthType strength,
                                                             IECClass[] sourceClasses, Cardinality sourceCardinality,
                                                             IECClass targetClass, Cardinality targetCardinality)
            {
            var ecRel = new ECRelationshipClass(relName);
            SetRelationshipAttributes(ecRel);

            // Source classes are added in array order. An empty array leaves the source end with
            // no classes.
            foreach (var ecClass in sourceClasses)
                ecRel.Source.AddClass(ecClass);
            ecRel.Source.Cardinality = sourceCardinality == Cardinality.Unbounded
                                           ? new RelationshipCardinality(StandardCardinality.ZeroN)
                                           : new RelationshipCardinality(StandardCardinality.ZeroOne);
            SetRelationshipConstraintAttributes(ecRel.Source);

            ecRel.Target.AddClass(targetClass);
            ecRel.Target.Cardinality = targetCardinality == Cardinality.Unbounded
                                           ? new RelationshipCardinality(StandardCardinality.ZeroN)
                                           : new RelationshipCardinality(StandardCardinality.ZeroOne);
            SetRelationshipConstraintAttributes(ecRel.Target);

            ecRel.Strength = strength;

            return ecRel;
            }

        #region Add Methods

        /// <summary>
        /// Checks that every class already belongs to some schema, then creates the relationship
        /// and adds it to schema. The returned class is already part of schema.
        /// </summary>
        public static IECRelationshipClass AddRelationship(IECSchema schema, string relName, StrengthType strength,
                                                           IECClass sourceClass, Cardinality sourceCardinality,
                                                           IECClass[] targetClasses, Cardinality targetCardinality)
            {
            return AddRelationshipInternal(schema, relName, strength, sourceClass, sourceCardinality, targetClasses, targetCardinality);
            }

        /// <summary>
        /// Adds the relationship as AddRelationship does, then sets the class extension's
        /// IsImplicit to true. The order is required: SetRelationshipAttributes, run inside
        /// CreateRelationship, writes IsImplicit false, so marking it implicit has to come after
        /// creation.
        /// </summary>
        public static IECRelationshipClass AddImplicitRelationship(IECSchema schema, string relName, StrengthType strength,
                                                           IECClass sourceClass, Cardinality sourceCardinality,
                                                           IECClass[] targetClasses, Cardinality targetCardinality)
            {
            var retVal = AddRelationshipInternal(schema, relName, strength, sourceClass, sourceCardinality, targetClasses, targetCardinality);
            if (retVal != null)
                SetRelationshipIsImplicit(retVal);
            return retVal;
            }

        /// <summary>
        /// Throws before creating anything when the source or any target class has no schema, so a
        /// rejected call leaves schema unchanged. The relationship can be added to a schema other
        /// than the classes' own schemas.
        /// </summary>
        private static IECRelationshipClass AddRelationshipInternal(IECSchema schema, string relName, StrengthType strength,
                                                                    IECClass sourceClass, Cardinality sourceCardinality,
                                                                    IECClass[] targetClasses, Cardinality targetCardinality)
            {
            if (sourceClass.Schema == null)
                throw new ArgumentNullException("Class " + ((IECNamed)sourceClass).Name + " not yet assigned to a schema");

            // Target classes are checked one at a time. The first class without a schema stops the
            // loop with the exception, and later targets are not examined.
            foreach (var target in targetClasses)
                {
                if (target.Schema == null)
                    throw new ArgumentNullException("Class " + ((IECNamed)target).Name + " not yet assigned to a schema");
                }

            // Built with the single-source overload, so sourceClass is the only class on the
            // source end and all targetClasses go on the target end.
            var ecRel = CreateRelationship(relName, strength, sourceClass, sourceCardinality, targetClasses, targetCardinality);
            schema.AddClass(ecRel);

            return ecRel;
            }

        /// <summary>
        /// Backward overload. The single targetClass goes on the relationship's source end and the
        /// sourceClasses array goes on its target end. sourceCardinality applies to the end holding
        /// targetClass and targetCardinality to the end holding sourceClasses. StrengthDirection is
        /// then set to Backward. Unlike AddRelationshipInternal, this overload makes no schema
        /// membership check.
        /// </summary>
        public static IECRelationshipClass AddRelationship(IECSchema schema, string relName, StrengthType strength,
                                                           IECClass[] sourceClasses, Cardinality sourceCardinality,
                                                           IECClass targetClass, Cardinality targetCardinality)
            {
            var ecRel = CreateRelationship(relName, strength, targetClass, sourceCardinality, sourceClasses,
                                           targetCardinality);
            // Set after creation and before the class is added to the schema. CreateRelationship
            // itself never changes the strength direction.
            ecRel.StrengthDirection = RelatedInstanceDirection.Backward;
            schema.AddClass(ecRel);

            return ecRel;
            }

        /// <summary>
        /// Extension-method variant that keeps sourceClasses on the source end and targetClass on
        /// the target end. It leaves strength direction at its default and, like the backward
        /// overload, skips the schema membership check.
        /// </summary>
        public static IECRelationshipClass AddRelationship2(this IECSchema schema, string relName, StrengthType strength,
                                                            IECClass[] sourceClasses, Cardinality sourceCardinality,
                                                            IECClass targetClass, Cardinality targetCardinality)
            {
            var ecRel = CreateRelationship(relName, strength, sourceClasses, sourceCardinality, targetClass,
                                           targetCardinality);
            schema.AddClass(ecRel);

            return ecRel;
            }

        #endregion

        #region WriteSchema Methods

        /// <summary>
        /// Names the file after the schema's full formatted name plus ".ecschema.xml". It records
        /// the bare name, not the full path, in fileNames and opens the file with FileMode.Create,
        /// so an existing file of that name is overwritten. WriteSchema closes the stream through
        /// the returned writer.
        /// </summary>
        private static ECSchemaXmlStreamWriter OpenXMLWriter(IECSchema schema, string filePath, IList<String> fileNames)
            {
            string schemaFileName = Bentley.ECObjects.ECObjects.FormatFullSchemaName(schema) + ".ecschema.xml";
            fileNames.Add(schemaFileName);
            return new ECSchemaXmlStreamWriter(new FileStream(Path.Combine(filePath, schemaFileName), FileMode.Create));
            }

        /// <summary>
        /// Serializes one schema into an already open writer. With wipeProductInfo, the three
        /// product fields of the SchemaExtension attribute are blanked before serialization and
        /// written back afterwards from captured copies, so the blanking affects only what is
        /// written. With addReferenced, every referenced schema is also serialized into this same
        /// writer, recursively.
        /// </summary>
        private static void WriteSchemaInternal(IECSchema schema, ECSchemaXmlStreamWriter xmlWriter, bool addReferenced, bool wipeProductInfo = false)
            {
            // Captured originals, written back in the restore step below. They start empty so the
            // restore has a value even when wipeProductInfo is false.
            string dllVersionNumberOriginal = string.Empty;
            string dllVersionStringOriginal = string.Empty;
            string dllProductExeOriginal = string.Empty;
            if (wipeProductInfo)
                {

                // The wipe applies only when the schema carries a SchemaExtension attribute.
                // Otherwise both the blanking and the restore are skipped.
                IECInstance schemaExtension = schema.GetCustomAttributes("SchemaExtension");
                if (schemaExtension != null)
                    {

                    // Each field is blanked only when it can be read as a string, and the value
                    // read is the one restored later.
                    if (schemaExtension["DllVersionNumber"].TryGetStringValue(out dllVersionNumberOriginal))
                        schemaExtension["DllVersionNumber"].NativeValue = string.Empty;

                    if (schemaExtension["VersionName"].TryGetStringValue(out dllVersionStringOriginal))
                        schemaExtension["VersionName"].NativeValue = string.Empty;

                    if (schemaExtension["ProductExe"].TryGetStringValue(out dllProductExeOriginal))
                        schemaExtension["ProductExe"].NativeValue = string.Empty;

                    }
                }
            xmlWriter.Serialize(schema);
            if (addReferenced)
                {
                // Referenced schemas are serialized with wipeProductInfo false, so only the top
                // schema's product fields are blanked in the output.
                foreach (var classPair in schema.GetReferencedSchemas())
                    WriteSchemaInternal(classPair, xmlWriter, true, false);
                }
            if (wipeProductInfo)
                {

                // The attribute is looked up again rather than reused from the blanking step. The
                // same three fields are then assigned from the captured strings.
                IECInstance schemaExtension = schema.GetCustomAttributes("SchemaExtension");
                if (schemaExtension != null)
                    {
                    schemaExtension["DllVersionNumber"].NativeValue = dllVersionNumberOriginal;
                    schemaExtension["VersionName"].NativeValue = dllVersionStringOriginal;
                    schemaExtension["ProductExe"].NativeValue = dllProductExeOriginal;
                    }
                }
            }

        /// <summary>
        /// Convenience form that writes formatted output into the default temp folder, with each
        /// referenced schema in its own file, and discards the list of written names.
        /// </summary>
        public static void WriteSchema(IECSchema schema)
            {
            WriteSchema(schema, null, true, false);
            }

        /// <summary>
        /// Writes the schema to its own file, then writes each referenced schema to its own file by
        /// recursion. It returns the bare file names in write order: the schema first, then each
        /// reference's list. Example: schema A referencing B, which references C, yields A's file,
        /// B's file, C's file. A schema reached through more than one reference is written again
        /// over the same file and listed again.
        /// </summary>
        public static IList<String> WriteSchema(IECSchema schema, string filePath, bool formatted, bool wipeProductInfo = false)
            {
            var fileNames = new List<string>();
            // A null filePath selects a fixed subfolder of the user's temp path. CreateDirectory
            // does nothing when that folder already exists, so repeated calls reuse it.
            if (filePath == null)
                {
                filePath = Path.Combine(Path.GetTempPath(), "CIF_Model_Schema");
                Directory.CreateDirectory(filePath);
                }
            // Opening the writer also appends this schema's file name to fileNames, so it precedes
            // every name added by the recursion below.
            ECSchemaXmlStreamWriter xmlWriter = OpenXMLWriter(schema, filePath, fileNames);
            // Unformatted is the inverse of the formatted argument, so formatted true produces
            // indented XML.
            xmlWriter.Unformatted = !formatted;
            // addReferenced is false because references get their own files through the loop below
            // rather than being appended to this file.
            WriteSchemaInternal(schema, xmlWriter, false, wipeProductInfo);
            // The file is closed before the loop below opens further files in the same folder.
            xmlWriter.Close();

            foreach (var referencedSchema in schema.GetReferencedSchemas())
                {
                // Each recursive call uses the same folder, formatting and wipe option, so every
                // file in the set is written consistently.
                fileNames.AddRange(WriteSchema(referencedSchema, filePath, formatted, wipeProductInfo));
                }
            return fileNames;
            }

        #endregion

        #region Set Attributes
        /// <summary>
        /// Called by every CreateRelationship overload. It reuses the class's
        /// RelationshipClassExtension instance if one exists, resets IsImplicit to false, and
        /// attaches a newly created DgnECRelationshipOptions instance with
        /// UseNewLocalKeyPersistence true. The later options setters find this instance and change
        /// it instead of creating another.
        /// </summary>
        private static void SetRelationshipAttributes(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            IECInstance instance = rel.GetCustomAttributes("RelationshipClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipClassExtensionClass.CreateInstance();
            instance["IsImplicit"].NativeValue = false;
            rel.SetCustomAttribute(instance);

            var relationshipOptions = StandardSchemas.Bentley_Standard_CustomAttributes["DgnECRelationshipOptions"].CreateInstance();
            relationshipOptions["UseNewLocalKeyPersistence"].NativeValue = true;
            rel.SetCustomAttribute(relationshipOptions);
            }

        /// <summary>
        /// Writes an explicit default into every constraint-extension slot the readers cast: false
        /// for the flags, None for IsDependencyTarget, empty strings for the selected-dependency
        /// names and Forward for its direction. An existing instance is reused, so any flag set
        /// earlier on this end is reset by this call. IsDependentOnReferenceAttachment is not among
        /// the slots written here.
        /// </summary>
        private static void SetRelationshipConstraintAttributes(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["GraphicHierarchy"].NativeValue = false;
            instance["PickHierarchyStop"].NativeValue = false;
            instance["PickHierarchyHide"].NativeValue = false;
            instance["IsMandatory"].NativeValue = false;
            instance["IsNotMandatory"].NativeValue = false;
            instance["NoChangePropagationToParent"].NativeValue = false;
            instance["NoPersistChangePropagation"].NativeValue = false;
            instance["NoDeleteChangePropagation"].NativeValue = false;
            instance["NoReferenceModificationPropagation"].NativeValue = false;
            instance["ForceReferenceRelationshipChange"].NativeValue = false;
            instance["ForceDeepCopy"].NativeValue = false;
            instance["HasProperties"].NativeValue = false;
            instance["SameElement"].NativeValue = false;
            instance["SameModel"].NativeValue = false;
            instance["SameFile"].NativeValue = false;
            instance["PersistChangesPropagationOnNewChildOnly"].NativeValue = false;
            instance["CanReferenceAnotherModel"].NativeValue = false;
            instance["CanReferenceNative"].NativeValue = false;
            instance["ForceTraverse"].NativeValue = false;
            // Stored as the private TargetRelationshipType enum. IsDependencyTarget and
            // IsSelectedPropagationDependencyTarget cast it back to that type.
            instance["IsDependencyTarget"].NativeValue = TargetRelationshipType.None;
            // An empty schema name means no selected dependency has been recorded.
            // SetRelationshipConstraintIsSelectedDependencyTarget tests exactly this to choose
            // between storing a first entry and appending.
            instance["IsSelectedDependencyTargetSchemaName"].NativeValue = "";
            // The private IsSelectedDependencyTarget iterator yields nothing while this list is
            // empty, and the parameterless directed overload returns false.
            instance["IsSelectedDependencyTargetRelationName"].NativeValue = "";
            // Default direction paired with the empty name list. The first selected-dependency
            // call overwrites it, and later calls leave it as the first call stored it.
            instance["IsSelectedDependencyTargetDirection"].NativeValue = RelatedInstanceDirection.Forward;
            instance["IsDependencyPresentation"].NativeValue = false;
            instance["IsDependency"].NativeValue = false;
            instance["IsDependencyForwarder"].NativeValue = false;
            instance["IsDependencyHierarchy"].NativeValue = false;
            instance["IgnoreUnresolvedCheck"].NativeValue = false;
            instance["IsChangeSubstitute"].NativeValue = false;
            instance["CanBeUnresolved"].NativeValue = false;
            instance["ReferenceCanHaveUnresolved"].NativeValue = false;

            relCst.SetCustomAttribute(instance);
            }
        #region Class Set Attributes

        /// <summary>
        /// Class-extension setters share one pattern: fetch the ClassExtension instance or create
        /// one, set a single flag true and store it back. Because the existing instance is reused,
        /// flags set by earlier calls on the same class survive. None of them can clear a flag.
        /// IsClassGraphic reads this one back.
        /// </summary>
        public static void SetClassIsGraphicAttribute(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["IsGraphic"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Same pattern for the IsClass3d flag. No reader for it appears in this class.
        /// </summary>
        public static void SetClassIsClass3dAttribute(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["IsClass3d"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }


        /// <summary>
        /// Internal setter for IsOwningElementClass. IsInstanceOwningElement reads it through the
        /// instance's class definition.
        /// </summary>
        internal static void SetClassIsOwningElement(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["IsOwningElementClass"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Writes the slot spelled "IsGraphicHierachyPath". IsClassGraphicHierarchyPath reads the
        /// same spelling, so the two have to change together.
        /// </summary>
        public static void SetClassIsGraphicHierarchyPathAttribute(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["IsGraphicHierachyPath"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Sets IsObsolete, which IsClassObsolete reads back as true.
        /// </summary>
        public static void SetClassIsObsoleteAttribute(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["IsObsolete"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Extension method that sets IsImplicit on the class extension. IsClassImplicit reads it
        /// back. This is the class-level flag, separate from the relationship-class extension used
        /// by SetRelationshipIsImplicit.
        /// </summary>
        public static void SetClassIsImplicit(this IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["IsImplicit"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Extension method for the IsImplicitBase flag, read back by IsClassImplicitBase.
        /// </summary>
        public static void SetClassIsImplicitBase(this IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["IsImplicitBase"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Sets CanBeNative, which CanClassBeNative reads back.
        /// </summary>
        public static void SetClassCanBeNative(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["CanBeNative"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Sets IsModel on this class only. IsClassModel also finds it through any subclass,
        /// because that reader walks base classes.
        /// </summary>
        public static void SetClassIsModelAttribute(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            instance["IsModel"].NativeValue = true;
            ecClass.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Shared reader for class-extension flags. It returns false when the class has no
        /// ClassExtension attribute, when the named property is absent from it, or when its value
        /// is null; otherwise it returns the stored bool. Only IsClassModel adds a base-class
        /// search, by recursing itself.
        /// </summary>
        private static bool CheckForBooleanCustomAttribute(IECClass ecClass, string propertyName)
            {
            if(ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));
            IECInstance instance = ecClass.GetCustomAttributes("ClassExtension");
            if (instance == null)
                return false;

            // A missing property and a null value both count as not set, so the cast below is
            // reached only with a value present.
            var cap = instance.FindPropertyValue(propertyName, false, false, false);
            if (cap == null || cap.IsNull)
                return false;
            return (bool)instance[propertyName].NativeValue;
            }

        /// <summary>
        /// True only when IsGraphic is stored as true on this class's extension, as
        /// SetClassIsGraphicAttribute does.
        /// </summary>
        public static bool IsClassGraphic(IECClass ecClass)
            {
            return CheckForBooleanCustomAttribute(ecClass, "IsGraphic");
            }

        /// <summary>
        /// Returns true without comparing unless both instances are ECDInstance objects; only then
        /// are their class layout checksums compared. Example: an ECDInstance paired with any other
        /// IECInstance returns true, and two ECDInstances with checksums 5 and 7 return false.
        /// </summary>
        public static bool HaveCompatibleClasses(IECInstance instA, IECInstance instB)
            {
            var ecdInstA = instA as ECDInstance;
            var ecdInstB = instB as ECDInstance;

            return ecdInstA == null || ecdInstB == null || ecdInstA.ClassLayoutChecksum == ecdInstB.ClassLayoutChecksum;
            }

        /// <summary>
        /// Reads IsObsolete through the shared reader, so a class without the attribute is reported
        /// as not obsolete.
        /// </summary>
        public static bool IsClassObsolete(IECClass ecClass)
            {
            return CheckForBooleanCustomAttribute(ecClass, "IsObsolete");
            }

        /// <summary>
        /// Private helper kept behind IsInstanceOwningElement, which adds the null check for the
        /// instance.
        /// </summary>
        private static bool IsClassOwningElement(IECClass ecClass)
            {
            return CheckForBooleanCustomAttribute(ecClass, "IsOwningElementClass");
            }

        /// <summary>
        /// Requires a non-null instance. The flag is read from its class definition, so every
        /// instance of a class marked by SetClassIsOwningElement returns true.
        /// </summary>
        public static bool IsInstanceOwningElement(IECInstance ecInstance)
            {
            if (ecInstance == null)
                throw new ArgumentNullException(nameof(ecInstance));
            return IsClassOwningElement(ecInstance.ClassDefinition);
            }

        /// <summary>
        /// Reads the slot spelled "IsGraphicHierachyPath", matching
        /// SetClassIsGraphicHierarchyPathAttribute. Renaming one spelling without the other makes
        /// this always false.
        /// </summary>
        public static bool IsClassGraphicHierarchyPath(IECClass ecClass)
            {
            return CheckForBooleanCustomAttribute(ecClass, "IsGraphicHierachyPath");
            }

        /// <summary>
        /// Reads the class-level IsImplicit flag, not the relationship-class one that
        /// IsImplicit(IECRelationshipClass) caches.
        /// </summary>
        public static bool IsClassImplicit(IECClass ecClass)
            {
            return CheckForBooleanCustomAttribute(ecClass, "IsImplicit");
            }

        /// <summary>
        /// Reads IsImplicitBase from this class only, with no base-class search.
        /// </summary>
        public static bool IsClassImplicitBase(IECClass ecClass)
            {
            return CheckForBooleanCustomAttribute(ecClass, "IsImplicitBase");
            }

        /// <summary>
        /// Reads CanBeNative from this class only, with no base-class search.
        /// </summary>
        public static bool CanClassBeNative(IECClass ecClass)
            {
            return CheckForBooleanCustomAttribute(ecClass, "CanBeNative");
            }

        /// <summary>
        /// Walks the base-class graph depth first. It returns true as soon as this class or any
        /// ancestor has IsModel set, and false only after every branch is exhausted. Example: C
        /// derives from B, B from A, and only A is marked; IsClassModel(C) checks C, then B, then
        /// A, and returns true.
        /// </summary>
        public static bool IsClassModel(IECClass ecClass)
            {
            if (CheckForBooleanCustomAttribute(ecClass, "IsModel"))
                return true;
            // A null BaseClasses collection is treated as having no bases, which ends that branch
            // with false.
            if (ecClass.BaseClasses != null)
                {
                foreach (var baseClass in ecClass.BaseClasses)
                    {
                    if (IsClassModel(baseClass))
                        return true;
                    }
                }
            return false;
            }
        #endregion

        #region Relationship Constraing Set Attributes

        /// <summary>
        /// Constraint-extension setters share the class-setter pattern: reuse or create the
        /// RelationshipConstraintExtension instance on the one end passed, set a single slot, store
        /// it back. The caller chooses source or target, and the directed readers decide which end
        /// counts for a traversal direction. This flag counts on the source end for Forward and the
        /// target end for Backward.
        /// </summary>
        public static void SetRelationshipConstraintGraphicHierarchy(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["GraphicHierarchy"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read through PickHierarchyStop(DirectedRelationship), which pairs the source end with
        /// Backward and the target end with Forward, the reverse of GraphicHierarchy.
        /// </summary>
        public static void SetRelationshipConstraintPickHierarchyStop(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["PickHierarchyStop"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Its directed reader pairs the source end with Forward and the target end with Backward.
        /// </summary>
        public static void SetRelationshipConstraintPickHierarchyHide(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["PickHierarchyHide"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// IsMandatory(DirectedRelationship) reads the target end for Forward and the source end
        /// for Backward, so this is set on the end being reached.
        /// </summary>
        public static void SetRelationshipConstraintIsMandatory(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["IsMandatory"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Uses the same end pairing as IsMandatory: target for Forward, source for Backward.
        /// </summary>
        public static void SetRelationshipConstraintIsNotMandatory(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if(instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["IsNotMandatory"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// The directed reader caches both ends' values on the relationship class at its first
        /// call, so this is set before that call or it is not seen.
        /// </summary>
        public static void SetRelationshipConstraintNoChangePropagationToParent(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["NoChangePropagationToParent"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Also read through a cached directed reader, so it is set before the first
        /// NoPersistChangePropagation(DirectedRelationship) call on this class.
        /// </summary>
        public static void SetRelationshipConstraintNoPersistChangePropagation(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["NoPersistChangePropagation"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Stores a named value on the relationship class through NamedValueAccessor rather than a
        /// custom attribute on a constraint end, despite the method name.
        /// </summary>
        public static void SetRelationshipConstraintForcePersistChangePropagationToHoldingParent(IECRelationshipClass relClass)
            {
            if (relClass == null)
                throw new ArgumentNullException(nameof(relClass));

            NamedValueAccessor<ForcePersistChangePropagationToHoldingParent, bool>.SetIn(relClass, true);
            }
        /// <summary>
        /// Tests only whether the named value is present, not which bool it holds, so any earlier
        /// SetIn on this key yields true.
        /// </summary>
        internal static bool IsForcePersistChangePropagationToHoldingParent(IECRelationshipClass relClass)
            {
            return NamedValueAccessor<ForcePersistChangePropagationToHoldingParent, bool>.IsContainedIn(relClass);
            }

        /// <summary>
        /// Read by NoReferenceModificationPropagation, whose directed form pairs the source end
        /// with Forward and the target end with Backward.
        /// </summary>
        public static void SetRelationshipConstraintNoReferenceModificationPropagation(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["NoReferenceModificationPropagation"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read uncached by ForceReferenceRelationshipChange(DirectedRelationship), so a change
        /// takes effect on the next query.
        /// </summary>
        public static void SetRelationshipConstraintForceReferenceRelationshipChange(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["ForceReferenceRelationshipChange"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Writes the slot named ForceDeepCopy, which ReverseDefaultDeepCopyProcessing reads back.
        /// </summary>
        public static void SetRelationshipConstraintReverseDefaultDeepCopyProcessing(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["ForceDeepCopy"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Marks a property, not a constraint, with a constraint-extension instance to record the
        /// associated-string kind. Only Properties stores HasProperties true; Name and None both
        /// store false.
        /// </summary>
        private static void SetAssociatedPropertyType(IECProperty prop, AssociatedStringType stringType)
            {
            IECInstance instance = prop.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["HasProperties"].NativeValue = (stringType == AssociatedStringType.Properties);

            prop.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Maps the stored attribute back: no attribute gives None, HasProperties false gives Name,
        /// true gives Properties. A property written with None therefore reads back as Name.
        /// </summary>
        private static AssociatedStringType GetAssociatedPropertyType(IECProperty prop)
            {
            IECInstance instance = prop.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                return AssociatedStringType.None;
            if ((bool) instance["HasProperties"].NativeValue == false)
                return AssociatedStringType.Name;

            return AssociatedStringType.Properties;
            }

        /// <summary>
        /// Adds the string property that marks the source end as named. IsSourceNamed finds it by
        /// name and checks its attribute kind. Adding it after IsSourceNamed has already run for
        /// this class does not change the cached answer.
        /// </summary>
        public static void SetRelationshipSourceIsNamed(IECRelationshipClass relClass)
            {
            if (relClass == null)
                throw new ArgumentNullException(nameof(relClass));

            IECProperty stringProp = new ECProperty(SourceAssociatedStringPropertyName, Bentley.ECObjects.ECObjects.StringType);
            SetAssociatedPropertyType(stringProp, AssociatedStringType.Name);
            relClass.Add(stringProp);
            }

        /// <summary>
        /// Target-end counterpart. It adds the target string property with kind Name, which
        /// IsTargetNamed reports as true once computed.
        /// </summary>
        public static void SetRelationshipTargetIsNamed(IECRelationshipClass relClass)
            {
            if (relClass == null)
                throw new ArgumentNullException(nameof(relClass));

            IECProperty stringProp = new ECProperty(TargetAssociatedStringPropertyName, Bentley.ECObjects.ECObjects.StringType);
            SetAssociatedPropertyType(stringProp, AssociatedStringType.Name);
            relClass.Add(stringProp);
            }

        /// <summary>
        /// Reads the source string only when the instance's class declares the property; otherwise
        /// it returns false with name null. When the property is declared it returns true, whatever
        /// StringValue yields.
        /// </summary>
        internal static bool TryGetRelationshipSourceAssociatedString(IECRelationshipInstance instance, out string name)
            {
            name = null;
            if (! instance.ClassDefinition.Contains(SourceAssociatedStringPropertyName))
                return false;

            name = instance[SourceAssociatedStringPropertyName].StringValue;
            return true;
            }

        /// <summary>
        /// Writes through the property indexer without a declaration check, so it is used on
        /// instances whose class received the source string property from one of the source
        /// setters.
        /// </summary>
        internal static void SetRelationshipSourceAssociatedString(IECRelationshipInstance instance, string name)
            {
            instance[SourceAssociatedStringPropertyName].StringValue = name;
            }

        /// <summary>
        /// Stricter than the source reader: false when the property is undeclared, when the value
        /// object is null, or when the value is null. It returns true only with a non-null value,
        /// whose StringValue is returned in name.
        /// </summary>
        internal static bool TryGetRelationshipTargetAssociatedString(IECRelationshipInstance instance, out string name)
            {
            name = null;
            if (! instance.ClassDefinition.Contains(TargetAssociatedStringPropertyName))
                return false;

            IECPropertyValue stringProp = instance[TargetAssociatedStringPropertyName];

            if (stringProp == null)
                return false;

            if (stringProp.IsNull)
                return false;

            name = stringProp.StringValue;
            return true;
            }

        /// <summary>
        /// Like the source setter, it assumes the class declares the target string property.
        /// </summary>
        internal static void SetRelationshipTargetAssociatedString(IECRelationshipInstance instance, string name)
            {
            instance[TargetAssociatedStringPropertyName].StringValue = name;
            }

        /// <summary>
        /// Same as the named variant, but the attribute records Properties. For this class
        /// IsSourceNamed then returns false and HasSourceProperties returns true.
        /// </summary>
        public static void SetRelationshipSourceHasProperties(IECRelationshipClass relClass)
            {
            if (relClass == null)
                throw new ArgumentNullException(nameof(relClass));

            IECProperty stringProp = new ECProperty(SourceAssociatedStringPropertyName, Bentley.ECObjects.ECObjects.StringType);
            SetAssociatedPropertyType(stringProp, AssociatedStringType.Properties);
            relClass.Add(stringProp);
            }

        /// <summary>
        /// Target-end counterpart with kind Properties, which makes HasTargetProperties true and
        /// IsTargetNamed false.
        /// </summary>
        public static void SetRelationshipTargetHasProperties(IECRelationshipClass relClass)
            {
            if (relClass == null)
                throw new ArgumentNullException(nameof(relClass));

            IECProperty stringProp = new ECProperty(TargetAssociatedStringPropertyName, Bentley.ECObjects.ECObjects.StringType);
            SetAssociatedPropertyType(stringProp, AssociatedStringType.Properties);
            relClass.Add(stringProp);
            }

        /// <summary>
        /// Acts on the target end only. It sets CanReferenceAnotherModel, plus ForceTraverse when
        /// wantTraverse is true, then updates the class's DgnECRelationshipOptions. With
        /// wantTraverse it enables SameFileDifferentModelBackPointer and uses FileLocal pointers;
        /// otherwise it uses GuidOnly pointers. A class made by CreateRelationship already carries
        /// an options instance, so the create branch applies only to classes built elsewhere.
        /// </summary>
        public static void SetRelationshipConstraintCanReferenceAnotherModel(IECRelationshipClass rel, bool wantTraverse)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            IECRelationshipConstraint end = rel.Target;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["CanReferenceAnotherModel"].NativeValue = true;
            // ForceTraverse is only turned on here. Passing false leaves a previously set true in
            // place.
            if (wantTraverse)
                instance["ForceTraverse"].NativeValue = true;

            end.SetCustomAttribute(instance);

            IECInstance relationshipOptions = rel.GetCustomAttributes("DgnECRelationshipOptions");
            // A newly created options instance gets UseNewLocalKeyPersistence true, matching what
            // SetRelationshipAttributes writes on created classes.
            if (relationshipOptions == null)
                {
                relationshipOptions = StandardSchemas.Bentley_Standard_CustomAttributes["DgnECRelationshipOptions"].CreateInstance();
                relationshipOptions["UseNewLocalKeyPersistence"].NativeValue = true;
                }
            if (wantTraverse)
                {
                relationshipOptions["SameFileDifferentModelBackPointer"].NativeValue = true;
                // Both traversal settings are written together. The else branch sets only
                // PointerPersistence and leaves any earlier SameFileDifferentModelBackPointer
                // value unchanged.
                relationshipOptions["PointerPersistence"].NativeValue = PointerPersistence.FileLocal;
                }
            else
                relationshipOptions["PointerPersistence"].NativeValue = PointerPersistence.GuidOnly;
            rel.SetCustomAttribute(relationshipOptions);
            }

        /// <summary>
        /// Like CanReferenceAnotherModel with traversal, but pointers are GuidOnly and the options
        /// are marked BidirectionallyTraversable. SameFileDifferentModelBackPointer is not touched.
        /// </summary>
        public static void SetRelationshipConstraintSingleEndAndTraversable(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            IECRelationshipConstraint end = rel.Target;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["CanReferenceAnotherModel"].NativeValue = true;
            instance["ForceTraverse"].NativeValue = true;
            end.SetCustomAttribute(instance);

            IECInstance relationshipOptions = rel.GetCustomAttributes("DgnECRelationshipOptions");
            if (relationshipOptions == null)
                {
                relationshipOptions = StandardSchemas.Bentley_Standard_CustomAttributes["DgnECRelationshipOptions"].CreateInstance();
                relationshipOptions["UseNewLocalKeyPersistence"].NativeValue = true;
                }

            relationshipOptions["PointerPersistence"].NativeValue = PointerPersistence.GuidOnly;
            relationshipOptions["BidirectionallyTraversable"].NativeValue = true;

            rel.SetCustomAttribute(relationshipOptions);
            }

        /// <summary>
        /// Marks the target end only. The source end cannot be marked through this method.
        /// </summary>
        public static void SetRelationshipConstraintCanReferenceNative(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            IECRelationshipConstraint end = rel.Target;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["CanReferenceNative"].NativeValue = true;

            end.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Ordering is recorded by OrderedECRelationshipHelper rather than in the constraint
        /// extension, and IsOrdered reads it back through the same helper.
        /// </summary>
        public static void SetRelationshipConstraintIsOrdered(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            OrderedECRelationshipHelper.SetOrderedRelationshipAttributes(relCst, false);
            }

        /// <summary>
        /// Overwrites IsDependencyTarget with Standard. The slot holds one value, so a later call
        /// to the selected-propagation setter replaces it.
        /// </summary>
        public static void SetRelationshipConstraintIsDependencyTarget(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["IsDependencyTarget"].NativeValue = TargetRelationshipType.Standard;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Writes SelectedPropagation into the same slot as the Standard setter. Whichever setter
        /// ran last decides which of the two readers returns true.
        /// </summary>
        public static void SetRelationshipConstraintIsSelectedPropagationDependencyTarget(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["IsDependencyTarget"].NativeValue = TargetRelationshipType.SelectedPropagation;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Records which relationship classes a selected dependency targets. The first call, made
        /// while the schema name is still empty, stores the relation name, its schema's full name
        /// and the direction. Later calls append a comma and the name, leaving schema and direction
        /// as first stored. Example: calls with R1 then R2, both in schema S, leave names "R1,R2",
        /// schema S and the first call's direction.
        /// </summary>
        public static void SetRelationshipConstraintIsSelectedDependencyTarget(IECRelationshipConstraint relCst, IECRelationshipClass relation, RelatedInstanceDirection direction)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            if (string.IsNullOrEmpty(instance["IsSelectedDependencyTargetSchemaName"].NativeValue as string))
                {
                instance["IsSelectedDependencyTargetRelationName"].NativeValue = relation.Name;
                instance["IsSelectedDependencyTargetSchemaName"].NativeValue = relation.Schema.FullName;
                instance["IsSelectedDependencyTargetDirection"].NativeValue = direction;
                }
            else
                {
                IECPropertyValue names = instance["IsSelectedDependencyTargetRelationName"];
                // A null stored list becomes ",name", because the null-conditional yields null and
                // string concatenation treats null as empty.
                names.NativeValue = names.NativeValue?.ToString() + "," + relation.Name;
                }

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read by IsChangeSubstitute, whose directed form caches per end on first call.
        /// </summary>
        public static void SetRelationshipConstraintIsChangeSubstitute(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["IsChangeSubstitute"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read through CanBeUnresolved; the directed form pairs the source end with Forward and
        /// caches both ends.
        /// </summary>
        public static void SetRelationshipConstraintCanBeUnresolved(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["CanBeUnresolved"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read through ReferenceCanHaveUnresolved, with the same source-for-Forward pairing and
        /// caching.
        /// </summary>
        public static void SetRelationshipConstraintReferenceCanHaveUnresolved(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException("relCst");

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["ReferenceCanHaveUnresolved"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Sets IsImplicit on the relationship-class extension. IsImplicit(IECRelationshipClass)
        /// caches its answer per class, so this is set before the first query.
        /// AddImplicitRelationship calls it after creation to override the false default.
        /// </summary>
        public static void SetRelationshipIsImplicit(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            IECInstance instance = rel.GetCustomAttributes("RelationshipClassExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipClassExtensionClass.CreateInstance();
            instance["IsImplicit"].NativeValue = true;
            rel.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read by IsDependencyPresentation; the directed form caches both ends on first call.
        /// </summary>
        public static void SetRelationshipConstraintIsDependencyPresentation(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["IsDependencyPresentation"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Paired with the source end for Forward and the target end for Backward by
        /// IsDependency(DirectedRelationship).
        /// </summary>
        public static void SetRelationshipConstraintIsDependency(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["IsDependency"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read through the cached IsDependencyForwarder(DirectedRelationship), with the same end
        /// pairing.
        /// </summary>
        public static void SetRelationshipConstraintIsDependencyForwarder(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["IsDependencyForwarder"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read through the cached IsDependencyHierarchy(DirectedRelationship), with the same end
        /// pairing.
        /// </summary>
        public static void SetRelationshipConstraintIsDependencyHierarchy(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["IsDependencyHierarchy"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Read through IgnoreUnresolvedCheck, whose directed form caches both ends on first call.
        /// </summary>
        public static void SetIgnoreUnresolvedCheck(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["IgnoreUnresolvedCheck"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }

        /// <summary>
        /// This slot is not among the defaults written by SetRelationshipConstraintAttributes. Its
        /// reader returns false when the end has no extension attribute at all.
        /// </summary>
        public static void SetRelationshipConstraintIsDependentOnReferenceAttachment(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();

            instance["IsDependentOnReferenceAttachment"].NativeValue = true;

            relCst.SetCustomAttribute(instance);
            }
        #endregion
        #endregion

        #region RelationshipHelpers
        /// <summary>
        /// The answer is cached on the class under the IsNamedAccessorSource key. The first call
        /// looks up the source string property, checks that its attribute kind is Name and stores
        /// the result; later calls return the stored value without looking again.
        /// </summary>
        private static bool IsSourceNamed(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool retVal;
            if (!NamedValueAccessor<IsNamedAccessorSource, bool>.TryGetFrom(rel, out retVal))
                {
                var prop = rel[SourceAssociatedStringPropertyName];
                // The null check treats a class without the property as not named, and that false
                // is cached like a true would be.
                retVal = (prop != null && GetAssociatedPropertyType(prop) == AssociatedStringType.Name);
                NamedValueAccessor<IsNamedAccessorSource, bool>.SetIn(rel, retVal);
                }
            return retVal;
            }

        /// <summary>
        /// Target counterpart, cached separately under IsNamedAccessorTarget so the two ends never
        /// share a stored answer.
        /// </summary>
        private static bool IsTargetNamed(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool retVal;
            if (!NamedValueAccessor<IsNamedAccessorTarget, bool>.TryGetFrom(rel, out retVal))
                {
                var prop = rel[TargetAssociatedStringPropertyName];
                retVal = (prop != null && GetAssociatedPropertyType(prop) == AssociatedStringType.Name);
                NamedValueAccessor<IsNamedAccessorTarget, bool>.SetIn(rel, retVal);
                }
            return retVal;
            }

        /// <summary>
        /// Maps "target" to the end reached by the traversal: Forward reads the class's target end,
        /// Backward its source end. Example: for a class whose source end is named, this returns
        /// true only when traversed Backward.
        /// </summary>
        public static bool IsTargetNamed(DirectedRelationship rel)
            {
            if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                return IsTargetNamed(rel.RelationshipClass);
            return IsSourceNamed(rel.RelationshipClass);
            }

        /// <summary>
        /// Mirror mapping: Forward reads the class's source end, Backward its target end.
        /// </summary>
        public static bool IsSourceNamed(DirectedRelationship rel)
            {
            if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                return IsSourceNamed(rel.RelationshipClass);
            return IsTargetNamed(rel.RelationshipClass);
            }

        /// <summary>
        /// Cached like IsSourceNamed but under a separate key, testing for kind Properties instead
        /// of Name.
        /// </summary>
        private static bool HasSourceProperties(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool retVal;
            if (!NamedValueAccessor<HasPropertiesAccessorSource, bool>.TryGetFrom(rel, out retVal))
                {
                var prop = rel[SourceAssociatedStringPropertyName];
                retVal = (prop != null && GetAssociatedPropertyType(prop) == AssociatedStringType.Properties);
                NamedValueAccessor<HasPropertiesAccessorSource, bool>.SetIn(rel, retVal);
                }
            return retVal;
            }

        /// <summary>
        /// Target counterpart, cached under HasPropertiesAccessorTarget.
        /// </summary>
        private static bool HasTargetProperties(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool retVal;
            if (!NamedValueAccessor<HasPropertiesAccessorTarget, bool>.TryGetFrom(rel, out retVal))
                {
                var prop = rel[TargetAssociatedStringPropertyName];
                retVal = (prop != null && GetAssociatedPropertyType(prop) == AssociatedStringType.Properties);
                NamedValueAccessor<HasPropertiesAccessorTarget, bool>.SetIn(rel, retVal);
                }
            return retVal;
            }

        /// <summary>
        /// Forward reads the class's target end and Backward its source end, the same mapping as
        /// IsTargetNamed.
        /// </summary>
        public static bool HasTargetProperties(DirectedRelationship rel)
            {
            if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                return HasTargetProperties(rel.RelationshipClass);
            return HasSourceProperties(rel.RelationshipClass);
            }

        /// <summary>
        /// Forward reads the class's source end and Backward its target end.
        /// </summary>
        public static bool HasSourceProperties(DirectedRelationship rel)
            {
            if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                return HasSourceProperties(rel.RelationshipClass);

            return HasTargetProperties(rel.RelationshipClass);
            }

        /// <summary>
        /// Stored as a named value on the class and read back by
        /// RuleShouldBePersistedInMasterModel. Nothing here resets it to false.
        /// </summary>
        public static void SetRuleShouldBePersistedInMasterModel(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            NamedValueAccessor<RuleShouldBePersistedInMasterModel, bool>.SetIn(ecClass, true);
            }

        /// <summary>
        /// Marks the target end SameElement and refuses when the source end allows more than one
        /// instance. With CreateRelationship that means sourceCardinality must not be Unbounded,
        /// because Unbounded gives 0..N.
        /// </summary>
        public static void SetRelationshipConstraintSameElement(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            if (rel.Source.Cardinality.UpperLimit > 1)
                throw new Exception("The relation cardinality is more than one. Cannot set 'SameElement' Attribute.");

            IECRelationshipConstraint end = rel.Target;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["SameElement"].NativeValue = true;
            end.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Backward form: it checks the target end's cardinality and marks the source end.
        /// </summary>
        public static void SetRelationshipConstraintSameElementBackward(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            if (rel.Target.Cardinality.UpperLimit > 1)
                throw new Exception("The relation cardinality is more than one. Cannot set 'SameElement' Attribute.");

            IECRelationshipConstraint end = rel.Source;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["SameElement"].NativeValue = true;
            end.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Same rule as SameElement: the source end must allow at most one instance, and the target
        /// end is marked.
        /// </summary>
        public static void SetRelationshipConstraintSameModel(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            if (rel.Source.Cardinality.UpperLimit > 1)
                throw new Exception("The relation cardinality is more than one. Cannot set 'SameModel' Attribute.");

            IECRelationshipConstraint end = rel.Target;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["SameModel"].NativeValue = true;
            end.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Same cardinality rule, applied to the SameFile slot on the target end.
        /// </summary>
        public static void SetRelationshipConstraintSameFile(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            if (rel.Source.Cardinality.UpperLimit > 1)
                throw new Exception("The relation cardinality is more than one. Cannot set 'SameFile' Attribute.");

            IECRelationshipConstraint end = rel.Target;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["SameFile"].NativeValue = true;
            end.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Allowed only on Embedding or Holding relationships. Any other strength throws before the
        /// target end is touched.
        /// </summary>
        public static void SetRelationshipConstraintPersistChangesPropagationOnNewChildOnly(
            IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            if (rel.Strength != StrengthType.Embedding && rel.Strength != StrengthType.Holding)
                throw new Exception(
                    "The relation is not embedding or holding. Cannot set 'PersistChangesPropagationOnNewChildOnly' Attribute.");

            IECRelationshipConstraint end = rel.Target;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["PersistChangesPropagationOnNewChildOnly"].NativeValue = true;
            end.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Backward form of SameModel: it checks the target end's cardinality and marks the source
        /// end.
        /// </summary>
        public static void SetRelationshipConstraintSameModelBackward(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            if (rel.Target.Cardinality.UpperLimit > 1)
                throw new Exception("The relation cardinality is more than one. Cannot set 'SameModel' Attribute.");

            IECRelationshipConstraint end = rel.Source;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["SameModel"].NativeValue = true;
            end.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Backward form of SameFile: it checks the target end's cardinality and marks the source
        /// end.
        /// </summary>
        public static void SetRelationshipConstraintSameFileBackward(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            if (rel.Target.Cardinality.UpperLimit > 1)
                throw new Exception("The relation cardinality is more than one. Cannot set 'SameFile' Attribute.");

            IECRelationshipConstraint end = rel.Source;

            IECInstance instance = end.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECRelationshipConstraintExtensionClass.CreateInstance();
            instance["SameFile"].NativeValue = true;
            end.SetCustomAttribute(instance);
            }
        #endregion

        #region Constraint Attributes
        /// <summary>
        /// Constraint readers in this region fetch the RelationshipConstraintExtension instance and
        /// cast the stored value directly. They expect ends whose defaults were written by
        /// SetRelationshipConstraintAttributes, as CreateRelationship does.
        /// </summary>
        public static bool GraphicHierarchy(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["GraphicHierarchy"].NativeValue;
            }

        /// <summary>
        /// Private and uncached; the directed overload below is the public entry point.
        /// </summary>
        private static bool PickHierarchyStop(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["PickHierarchyStop"].NativeValue;
            }

        private static bool PickHierarchyHide(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["PickHierarchyHide"].NativeValue;
            }

        /// <summary>
        /// Private end reader used by IsMandatory(DirectedRelationship), which chooses the end by
        /// direction.
        /// </summary>
        private static bool IsMandatory(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["IsMandatory"].NativeValue;
            }

        private static bool IsNotMandatory(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["IsNotMandatory"].NativeValue;
            }

        /// <summary>
        /// Private end reader that feeds the cached
        /// NoChangePropagationToParent(DirectedRelationship).
        /// </summary>
        private static bool NoChangePropagationToParent(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["NoChangePropagationToParent"].NativeValue;
            }

        private static bool NoPersistChangePropagation(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["NoPersistChangePropagation"].NativeValue;
            }

        private static bool NoReferenceModificationPropagation(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["NoReferenceModificationPropagation"].NativeValue;
            }

        private static bool ForceReferenceRelationshipChange(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["ForceReferenceRelationshipChange"].NativeValue;
            }

        /// <summary>
        /// Reads the ForceDeepCopy slot written by
        /// SetRelationshipConstraintReverseDefaultDeepCopyProcessing.
        /// </summary>
        private static bool ReverseDefaultDeepCopyProcessing(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["ForceDeepCopy"].NativeValue;
            }

        /// <summary>
        /// Reads SameElement on the given end. SetRelationshipConstraintSameElement writes it on
        /// the target end and the Backward variant writes it on the source end.
        /// </summary>
        public static bool IsStoreSameElement(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["SameElement"].NativeValue;
            }

        /// <summary>
        /// Reads SameModel on the end passed, so the caller picks target or source to match the
        /// setter used.
        /// </summary>
        public static bool IsStoreSameModel(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["SameModel"].NativeValue;
            }

        public static bool IsStoreSameFile(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["SameFile"].NativeValue;
            }

        /// <summary>
        /// Reads the slot that only the Embedding-or-Holding setter turns on, always on the target
        /// end.
        /// </summary>
        public static bool PersistChangesPropagationOnNewChildOnly(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["PersistChangesPropagationOnNewChildOnly"].NativeValue;
            }

        public static bool CanReferenceAnotherModel(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["CanReferenceAnotherModel"].NativeValue;
            }

        /// <summary>
        /// Forward checks the class's target end and Backward its source end, matching
        /// SetRelationshipConstraintCanReferenceAnotherModel, which marks the target end.
        /// </summary>
        public static bool CanReferenceAnotherModel(DirectedRelationship relation)
            {
            if (relation == null)
                throw new ArgumentNullException(nameof(relation));

            if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                return CanReferenceAnotherModel(relation.RelationshipClass.Target);
            return CanReferenceAnotherModel(relation.RelationshipClass.Source);
            }

        public static bool CanReferenceNative(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["CanReferenceNative"].NativeValue;
            }

        /// <summary>
        /// Unlike most readers here, an end with no extension attribute returns false instead of
        /// being cast.
        /// </summary>
        public static bool IsForceTraverse(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                return false;
            return (bool)instance["ForceTraverse"].NativeValue;
            }

        /// <summary>
        /// Starts from the source end and switches to the target end only for Backward, so Forward
        /// reads the source end even though the setters above mark the target end.
        /// </summary>
        public static bool IsForceTraverse(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            IECRelationshipConstraint end = rel.RelationshipClass.Source;
            if (rel.RelatedDirection == RelatedInstanceDirection.Backward)
                end = rel.RelationshipClass.Target;

            return IsForceTraverse(end);
            }

        /// <summary>
        /// Delegates to OrderedECRelationshipHelper, the same helper
        /// SetRelationshipConstraintIsOrdered uses.
        /// </summary>
        public static bool IsOrdered(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            return OrderedECRelationshipHelper.SupportsOrderedRelationships(relCst);
            }

        /// <summary>
        /// Compares the stored enum with Standard, so SelectedPropagation and None both give false.
        /// </summary>
        public static bool IsDependencyTarget(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (TargetRelationshipType) instance["IsDependencyTarget"].NativeValue == TargetRelationshipType.Standard;
            }

        /// <summary>
        /// True only for SelectedPropagation. Standard and None give false.
        /// </summary>
        public static bool IsSelectedPropagationDependencyTarget(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (TargetRelationshipType) instance["IsDependencyTarget"].NativeValue == TargetRelationshipType.SelectedPropagation;
            }

        /// <summary>
        /// Iterator: nothing, including the null check, runs until the sequence is enumerated, and
        /// every enumeration reads the attribute afresh. It yields nothing while the name list is
        /// empty; otherwise it locates the stored schema by exact name and yields one
        /// DirectedRelationship per comma-separated name, all with the stored direction. Example:
        /// names "R1,R2" give two entries, R1 then R2.
        /// </summary>
        private static IEnumerable<DirectedRelationship> IsSelectedDependencyTarget(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");

            var relationNames = (string)instance["IsSelectedDependencyTargetRelationName"].NativeValue;
            if (relationNames == "")
                yield break;
            var schemaName = (string)instance["IsSelectedDependencyTargetSchemaName"].NativeValue;
            var direction = (RelatedInstanceDirection) instance["IsSelectedDependencyTargetDirection"].NativeValue;

            // Splitting on ',' reverses the appending done by the setter. Names are used as
            // stored, without trimming.
            var relationNameArray = relationNames.Split(',');

            // Located once per enumeration and shared by every listed name, using an exact match
            // on the full name the setter stored.
            var schema = Bentley.ECObjects.ECObjects.LocateSchema(schemaName, SchemaMatchType.Exact, null, null);
            foreach (var relationName in relationNameArray)
                {
                var relationship = schema.GetClass(relationName) as IECRelationshipClass;
                yield return new DirectedRelationship(relationship, direction);
                }
            }

        public static bool IsChangeSubstitute(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["IsChangeSubstitute"].NativeValue;
            }

        public static bool CanBeUnresolved(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["CanBeUnresolved"].NativeValue;
            }

        public static bool ReferenceCanHaveUnresolved(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["ReferenceCanHaveUnresolved"].NativeValue;
            }

        public static bool IsDependencyPresentation(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["IsDependencyPresentation"].NativeValue;
            }

        public static bool IsDependentOnReferenceAttachment(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            if (instance == null)
                return false;

            return (bool)instance["IsDependentOnReferenceAttachment"].NativeValue;
            }

        public static bool IsDependency(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["IsDependency"].NativeValue;
            }

        public static bool IsDependencyForwarder(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["IsDependencyForwarder"].NativeValue;
            }

        public static bool IsDependencyHierarchy(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool) instance["IsDependencyHierarchy"].NativeValue;
            }

        public static bool IgnoreUnresolvedCheck(IECRelationshipConstraint relCst)
            {
            if (relCst == null)
                throw new ArgumentNullException(nameof(relCst));

            IECInstance instance = relCst.GetCustomAttributes("RelationshipConstraintExtension");
            return (bool)instance["IgnoreUnresolvedCheck"].NativeValue;
            }

        /// <summary>
        /// Directed readers combine two end flags with the traversal direction. Here the source
        /// end's flag counts for Forward and the target end's for Backward. Example:
        /// GraphicHierarchy set only on the source end gives true for Forward and false for
        /// Backward. This reader is uncached.
        /// </summary>
        public static bool GraphicHierarchy(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            return (GraphicHierarchy(rel.RelationshipClass.Source) && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    GraphicHierarchy(rel.RelationshipClass.Target) && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Reversed pairing: the source flag counts for Backward and the target flag for Forward.
        /// </summary>
        public static bool PickHierarchyStop(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            return (PickHierarchyStop(rel.RelationshipClass.Source) && rel.RelatedDirection == RelatedInstanceDirection.Backward ||
                    PickHierarchyStop(rel.RelationshipClass.Target) && rel.RelatedDirection == RelatedInstanceDirection.Forward);
            }

        /// <summary>
        /// Uncached; the source end counts for Forward and the target end for Backward.
        /// </summary>
        public static bool PickHierarchyHide(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            return (PickHierarchyHide(rel.RelationshipClass.Source) && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    PickHierarchyHide(rel.RelationshipClass.Target) && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Extension method, uncached: the target end counts for Forward and the source end for
        /// Backward.
        /// </summary>
        public static bool IsMandatory(this DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            return (IsMandatory(rel.RelationshipClass.Target) && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    IsMandatory(rel.RelationshipClass.Source) && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Same end pairing as IsMandatory: target for Forward, source for Backward, read on every
        /// call.
        /// </summary>
        public static bool IsNotMandatory(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            return (IsNotMandatory(rel.RelationshipClass.Target) && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    IsNotMandatory(rel.RelationshipClass.Source) && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Caches each end's IsDependency flag on the relationship class under separate source and
        /// target keys on the first call, then pairs source with Forward and target with Backward.
        /// Because of the cache, attributes changed after the first call are not seen.
        /// </summary>
        public static bool IsDependency(this DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<IsDependencyAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsDependency(rel.RelationshipClass.Source);
                NamedValueAccessor<IsDependencyAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if (!NamedValueAccessor<IsDependencyAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsDependency(rel.RelationshipClass.Target);
                NamedValueAccessor<IsDependencyAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }

            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Same cached pattern as IsDependency, using the IsDependencyForwarder keys and slot.
        /// </summary>
        public static bool IsDependencyForwarder(this DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<IsDependencyForwarderAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsDependencyForwarder(rel.RelationshipClass.Source);
                NamedValueAccessor<IsDependencyForwarderAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if (!NamedValueAccessor<IsDependencyForwarderAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsDependencyForwarder(rel.RelationshipClass.Target);
                NamedValueAccessor<IsDependencyForwarderAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }

            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }
        
        /// <summary>
        /// Same cached pattern, using the IsDependencyHierarchy keys and slot.
        /// </summary>
        public static bool IsDependencyHierarchy(this DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if(!NamedValueAccessor<IsDependencyHierarchyAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsDependencyHierarchy(rel.RelationshipClass.Source);
                NamedValueAccessor<IsDependencyHierarchyAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if (!NamedValueAccessor<IsDependencyHierarchyAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsDependencyHierarchy(rel.RelationshipClass.Target);
                NamedValueAccessor<IsDependencyHierarchyAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }

            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Same cached pattern: source for Forward, target for Backward, stored on first call.
        /// </summary>
        public static bool IgnoreUnresolvedCheck(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<IgnoreUnresolvedCheckAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IgnoreUnresolvedCheck(rel.RelationshipClass.Source);
                NamedValueAccessor<IgnoreUnresolvedCheckAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if (!NamedValueAccessor<IgnoreUnresolvedCheckAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IgnoreUnresolvedCheck(rel.RelationshipClass.Target);
                NamedValueAccessor<IgnoreUnresolvedCheckAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }

            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Same cached pattern for IsChangeSubstitute. Both ends are computed and stored even
        /// though only one is used for a given direction.
        /// </summary>
        public static bool IsChangeSubstitute(this DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<IsChangeSubstituteAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsChangeSubstitute(rel.RelationshipClass.Source);
                NamedValueAccessor<IsChangeSubstituteAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if(!NamedValueAccessor<IsChangeSubstituteAccessorTarget,bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsChangeSubstitute(rel.RelationshipClass.Target);
                NamedValueAccessor<IsChangeSubstituteAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }
            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Same cached pattern for CanBeUnresolved, with source for Forward and target for
        /// Backward.
        /// </summary>
        public static bool CanBeUnresolved(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<CanBeUnresolvedAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = CanBeUnresolved(rel.RelationshipClass.Source);
                NamedValueAccessor<CanBeUnresolvedAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if (!NamedValueAccessor<CanBeUnresolvedAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = CanBeUnresolved(rel.RelationshipClass.Target);
                NamedValueAccessor<CanBeUnresolvedAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }

            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Same cached pattern for ReferenceCanHaveUnresolved.
        /// </summary>
        public static bool ReferenceCanHaveUnresolved(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<ReferenceCanHaveUnresolvedAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = ReferenceCanHaveUnresolved(rel.RelationshipClass.Source);
                NamedValueAccessor<ReferenceCanHaveUnresolvedAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if(!NamedValueAccessor<ReferenceCanHaveUnresolvedAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = ReferenceCanHaveUnresolved(rel.RelationshipClass.Target);
                NamedValueAccessor<ReferenceCanHaveUnresolvedAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }

            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Cached per class under IsImplicitAccessor. On the first call it reads the class
        /// extension's IsImplicit when present and stores the result, so a later
        /// SetRelationshipIsImplicit is not reflected.
        /// </summary>
        public static bool IsImplicit(IECRelationshipClass rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool retVal;
            if (!NamedValueAccessor<IsImplicitAccessor, bool>.TryGetFrom(rel, out retVal))
                {
                IECInstance instance = rel.GetCustomAttributes("RelationshipClassExtension");
                if (instance != null)
                    retVal = (bool) instance["IsImplicit"].NativeValue;
                NamedValueAccessor<IsImplicitAccessor, bool>.SetIn(rel, retVal);
                }
            return retVal;
            }

        /// <summary>
        /// Cached pattern comparing each end with Standard: source for Forward, target for
        /// Backward.
        /// </summary>
        public static bool IsDependencyTarget(this DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if(!NamedValueAccessor<IsDependencyTargetAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsDependencyTarget(rel.RelationshipClass.Source);
                NamedValueAccessor<IsDependencyTargetAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if(!NamedValueAccessor<IsDependencyTargetAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsDependencyTarget(rel.RelationshipClass.Target);
                NamedValueAccessor<IsDependencyTargetAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }
            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Cached pattern comparing each end with SelectedPropagation, with the same end pairing.
        /// </summary>
        public static bool IsSelectedPropagationDependencyTarget(this DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<IsSelectedPropagationDependencyTargetAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsSelectedPropagationDependencyTarget(rel.RelationshipClass.Source);
                NamedValueAccessor<IsSelectedPropagationDependencyTargetAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if (!NamedValueAccessor<IsSelectedPropagationDependencyTargetAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsSelectedPropagationDependencyTarget(rel.RelationshipClass.Target);
                NamedValueAccessor<IsSelectedPropagationDependencyTargetAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }
            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Caches the deferred sequence from the private iterator for each end, then hands back the
        /// source end's sequence for Forward and the target end's for Backward. The cached object
        /// is a deferred iterator, so the relationship list is rebuilt from the attribute each time
        /// the caller enumerates it.
        /// </summary>
        public static bool IsSelectedDependencyTarget(this DirectedRelationship rel, out IEnumerable<DirectedRelationship> relation)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            IEnumerable<DirectedRelationship> source;
            if (!NamedValueAccessor<IsSelectedDependencyTargetAccessorSource, IEnumerable<DirectedRelationship>>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsSelectedDependencyTarget(rel.RelationshipClass.Source);
                NamedValueAccessor<IsSelectedDependencyTargetAccessorSource, IEnumerable<DirectedRelationship>>.SetIn(rel.RelationshipClass, source);
                }
            IEnumerable<DirectedRelationship> target;
            if (!NamedValueAccessor<IsSelectedDependencyTargetAccessorTarget, IEnumerable<DirectedRelationship>>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsSelectedDependencyTarget(rel.RelationshipClass.Target);
                NamedValueAccessor<IsSelectedDependencyTargetAccessorTarget, IEnumerable<DirectedRelationship>>.SetIn(rel.RelationshipClass, target);
                }

            // The boolean reports whether a sequence object was obtained. An empty name list still
            // gives a sequence, which enumerates to nothing.
            if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                {
                relation = source;
                return source != null;
                }
            relation = target;
            return target != null;
            }

        /// <summary>
        /// Uncached check on the same end the out overload picks: true when the stored
        /// relation-name list is not empty.
        /// </summary>
        public static bool IsSelectedDependencyTarget(this DirectedRelationship rel)
            {
            var constraintHolder = rel.RelatedDirection == RelatedInstanceDirection.Forward
                                       ? rel.RelationshipClass.Source
                                       : rel.RelationshipClass.Target;
            IECInstance customAttributes = constraintHolder.GetCustomAttributes("RelationshipConstraintExtension");
            return ((string)customAttributes["IsSelectedDependencyTargetRelationName"].NativeValue) != "";
            }

        /// <summary>
        /// Cached pattern for IsDependencyPresentation: source for Forward, target for Backward.
        /// </summary>
        public static bool IsDependencyPresentation(this DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if(!NamedValueAccessor<IsDependencyPresentationAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsDependencyPresentation(rel.RelationshipClass.Source);
                NamedValueAccessor<IsDependencyPresentationAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if(!NamedValueAccessor<IsDependencyPresentationAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsDependencyPresentation(rel.RelationshipClass.Target);
                NamedValueAccessor<IsDependencyPresentationAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }
            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Cached pattern for NoChangePropagationToParent, with the same end pairing.
        /// </summary>
        public static bool NoChangePropagationToParent(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<NoChangePropagationToParentAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = NoChangePropagationToParent(rel.RelationshipClass.Source);
                NamedValueAccessor<NoChangePropagationToParentAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if (!NamedValueAccessor<NoChangePropagationToParentAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = NoChangePropagationToParent(rel.RelationshipClass.Target);
                NamedValueAccessor<NoChangePropagationToParentAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }
            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Cached pattern for NoPersistChangePropagation, with the same end pairing.
        /// </summary>
        public static bool NoPersistChangePropagation(DirectedRelationship rel)
        {
        if (rel == null)
            throw new ArgumentNullException(nameof(rel));

        bool source;
        if (!NamedValueAccessor<NoPersistChangePropagationAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
            {
            source = NoPersistChangePropagation(rel.RelationshipClass.Source);
            NamedValueAccessor<NoPersistChangePropagationAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
            }
        bool target;
        if (!NamedValueAccessor<NoPersistChangePropagationAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
            {
            target = NoPersistChangePropagation(rel.RelationshipClass.Target);
            NamedValueAccessor<NoPersistChangePropagationAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
            }
        return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
        }

        /// <summary>
        /// Cached pattern for NoReferenceModificationPropagation, with the same end pairing.
        /// </summary>
        public static bool NoReferenceModificationPropagation(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if (!NamedValueAccessor<NoReferenceModificationPropagationAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = NoReferenceModificationPropagation(rel.RelationshipClass.Source);
                NamedValueAccessor<NoReferenceModificationPropagationAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }

            bool target;
            if( !NamedValueAccessor<NoReferenceModificationPropagationAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = NoReferenceModificationPropagation(rel.RelationshipClass.Target);
                NamedValueAccessor<NoReferenceModificationPropagationAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }
            return (source && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    target && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Uncached: it reads both ends on every call, source for Forward and target for Backward.
        /// </summary>
        public static bool ForceReferenceRelationshipChange(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            return (ForceReferenceRelationshipChange(rel.RelationshipClass.Source) && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    ForceReferenceRelationshipChange(rel.RelationshipClass.Target) && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Uncached, with the same pairing, reading the ForceDeepCopy slot on each end.
        /// </summary>
        public static bool ReverseDefaultDeepCopyProcessing(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            return (ReverseDefaultDeepCopyProcessing(rel.RelationshipClass.Source) && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    ReverseDefaultDeepCopyProcessing(rel.RelationshipClass.Target) && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Cached like the other directed readers, but the pairing is reversed: the target end's
        /// ordering counts for Forward and the source end's for Backward.
        /// </summary>
        public static bool IsOrdered(DirectedRelationship rel)
            {
            if (rel == null)
                throw new ArgumentNullException(nameof(rel));

            bool source;
            if(!NamedValueAccessor<IsOrderedAccessorSource, bool>.TryGetFrom(rel.RelationshipClass, out source))
                {
                source = IsOrdered(rel.RelationshipClass.Source);
                NamedValueAccessor<IsOrderedAccessorSource, bool>.SetIn(rel.RelationshipClass, source);
                }
            bool target;
            if(!NamedValueAccessor<IsOrderedAccessorTarget, bool>.TryGetFrom(rel.RelationshipClass, out target))
                {
                target = IsOrdered(rel.RelationshipClass.Target);
                NamedValueAccessor<IsOrderedAccessorTarget, bool>.SetIn(rel.RelationshipClass, target);
                }
            return (target && rel.RelatedDirection == RelatedInstanceDirection.Forward ||
                    source && rel.RelatedDirection == RelatedInstanceDirection.Backward);
            }

        /// <summary>
        /// Stored as a named value on the property, not as a custom attribute. It is set to true
        /// and not cleared here.
        /// </summary>
        public static void SetPropertyIgnoreInSnapShot(IECProperty property)
            {
            NamedValueAccessor<IgnoreInSnapshotAccessor, bool>.SetIn(property, true);
            }

        /// <summary>
        /// Builds a previous-name collection for the class with one entry for the old class and
        /// schema names, then stores it on the class as a named value.
        /// </summary>
        public static void SetPreviousClassName(IECClass ecClass, string oldClassName, string oldSchemaFullName)
            {
            var previousNameCollection = new PreviousNameCollection(ecClass);
            previousNameCollection.AddPreviousNameEntry(oldClassName, oldSchemaFullName,false);
            NamedValueAccessor<PreviousNameCollectionAccessor, PreviousNameCollection>.SetIn(ecClass, previousNameCollection);
            }

        private static string GetVersionString()
            {
            try
                {
                Version version = new Version(Bentley.PowerPlatform.Resx.ProductVersion);
                if (version.Minor > 0)
                    return string.Format("{0} Update {1}", Bentley.PowerPlatform.Resx.ProductNames_ShortMarketingName, version.Minor);
                else return Bentley.PowerPlatform.Resx.ProductNames_ShortMarketingName;
                }
            catch
                {
                // Any parse failure, such as a null, empty or malformed version string, falls back
                // to the plain short name.
                return Bentley.PowerPlatform.Resx.ProductNames_ShortMarketingName;
                }
            }

        /// <summary>
        /// Fills the product fields from the running platform's resources and stamps the current
        /// local time, then delegates to the full overload.
        /// </summary>
        public static void SetSchemaRevisionNumber(IECSchema ecSchema, int revision, int subrevision, object owner)
            {
            string strDllName = Bentley.PowerPlatform.Resx.ProductNames_ProductShortName;
            string strDllVersion = Bentley.PowerPlatform.Resx.ProductVersion;
            SetSchemaRevisionNumber(ecSchema,revision,subrevision,DateTime.Now,strDllVersion, GetVersionString(),strDllName);
            }

        /// <summary>
        /// Reuses or creates the SchemaExtension instance and overwrites all six fields together.
        /// WriteSchema's wipeProductInfo option later blanks three of them, DllVersionNumber,
        /// VersionName and ProductExe, only in the written file.
        /// </summary>
        public static void SetSchemaRevisionNumber(IECSchema ecSchema,int revision,int subrevision, DateTime date, string dllVersion,string versionString,string productExe)
            {
            if (ecSchema == null)
                throw new ArgumentNullException(nameof(ecSchema));

            IECInstance instance = ecSchema.GetCustomAttributes("SchemaExtension");
            if (instance == null)
                instance = SchemaFactory.GetInstance().ECSchemaExtensionClass.CreateInstance();
            instance["SchemaRevision"].NativeValue = revision;
            instance["SchemaSubRevision"].NativeValue = subrevision;
            instance["SchemaDate"].NativeValue = date;
            instance["DllVersionNumber"].NativeValue = dllVersion;
            instance["VersionName"].NativeValue = versionString;
            instance["ProductExe"].NativeValue = productExe;
            ecSchema.SetCustomAttribute(instance);
            }

        /// <summary>
        /// Returns false both when the value was never set and when it was stored as false.
        /// </summary>
        public static bool RuleShouldBePersistedInMasterModel(IECClass ecClass)
            {
            if (ecClass == null)
                throw new ArgumentNullException(nameof(ecClass));

            bool value;
            if(NamedValueAccessor<RuleShouldBePersistedInMasterModel,bool>.TryGetFrom(ecClass, out value))
                return value;
            return false;
            }

        /// <summary>
        /// Returns 0 when the schema has no SchemaExtension or the revision cannot be read as an
        /// int, so 0 cannot be told apart from an unset revision.
        /// </summary>
        public static int GetSchemaRevisionNumber(IECSchema ecSchema)
            {
            if (ecSchema == null)
                throw new ArgumentNullException(nameof(ecSchema));

            IECInstance instance = ecSchema.GetCustomAttributes("SchemaExtension");
            if (instance != null)
                {
                int value;
                bool attached = instance["SchemaRevision"].TryGetIntValue(out value);
                if (attached)
                    return value;
                }
            return 0;
            }

        /// <summary>
        /// Same fallback as the revision reader: 0 for a missing attribute or unreadable value.
        /// </summary>
        public static int GetSchemaSubrevisionNumber(IECSchema ecSchema)
            {
            if (ecSchema == null)
                throw new ArgumentNullException(nameof(ecSchema));

            IECInstance instance = ecSchema.GetCustomAttributes("SchemaExtension");
            if (instance != null)
                {
                int value;
                bool attached = instance["SchemaSubRevision"].TryGetIntValue(out value);
                if (attached)
                    return value;
                }
            return 0;
            }

        /// <summary>
        /// An empty string covers both a missing attribute and an unreadable value.
        /// </summary>
        public static string GetDllVersion(IECSchema ecSchema)
            {
            if (ecSchema == null)
                throw new ArgumentNullException(nameof(ecSchema));

            IECInstance instance = ecSchema.GetCustomAttributes("SchemaExtension");
            if (instance != null)
                {
                string value = string.Empty;
                bool attached = instance["DllVersionNumber"].TryGetStringValue(out value);
                if (attached)
                    return value;
                }
                return string.Empty;
            }
        /// <summary>
        /// Public overload that reads the stored VersionName, distinct from the private
        /// parameterless builder that computes one.
        /// </summary>
        public static string GetVersionString(IECSchema ecSchema)
            {
            if (ecSchema == null)
                throw new ArgumentNullException(nameof(ecSchema));

            IECInstance instance = ecSchema.GetCustomAttributes("SchemaExtension");
            if (instance != null)
                {
                string value = string.Empty;
                bool attached = instance["VersionName"].TryGetStringValue(out value);
                if (attached)
                    return value;
                }
            return string.Empty;
            }

        /// <summary>
        /// Returns ProductExe, or an empty string when it is absent or unreadable.
        /// </summary>
        public static string GetProductExe(IECSchema ecSchema)
            {
            if (ecSchema == null)
                throw new ArgumentNullException(nameof(ecSchema));

            IECInstance instance = ecSchema.GetCustomAttributes("SchemaExtension");
            if (instance != null)
                {
                string value = string.Empty;
                bool attached = instance["ProductExe"].TryGetStringValue(out value);
                if (attached)
                    return value;
                }
            return string.Empty;
            }

        /// <summary>
        /// Returns DateTime.MinValue when the schema has no SchemaExtension. When the attribute
        /// exists, the stored value is cast directly.
        /// </summary>
        public static DateTime GetSchemaDate(IECSchema ecSchema)
            {
            if (ecSchema == null)
                throw new ArgumentNullException(nameof(ecSchema));

            IECInstance instance = ecSchema.GetCustomAttributes("SchemaExtension");
            if (instance != null)
                {
                return ((DateTime) instance["SchemaDate"].NativeValue);                
                }
            return DateTime.MinValue;
            }

        /// <summary>
        /// Always sets the display-options attribute from isHidden. The items-schema identifier,
        /// built with false, is applied only when isItemsSchema is false.
        /// </summary>
        public static void SetBentleySchemaCustomAttributes(IECSchema ecSchema, bool isHidden, bool isItemsSchema)
            {
            ecSchema.SetCustomAttribute(new DisplayOptions(isHidden).CreatePopulatedCustomAttributeInstance());
            if(!isItemsSchema)
                (new ItemsSchemaIdentifier(false)).ApplyTo(ecSchema);
            }
        /// <summary>
        /// Resolves a fixed ECSChemas\Model subfolder. With shadow copying enabled, the application
        /// base directory is used, because a shadow-copied assembly's Location points into the
        /// shadow cache. Otherwise the folder of the assembly that called this method is used.
        /// </summary>
        internal static string GetECSChemasModelPath()
            {
            string path;
            var appDomain = AppDomain.CurrentDomain;
            if (appDomain.ShadowCopyFiles)
                path = appDomain.BaseDirectory;
            else
                {
                // GetCallingAssembly identifies the assembly of the immediate caller of this
                // method.
                var cA = Assembly.GetCallingAssembly ();
                path = Path.GetDirectoryName(cA.Location);
                }
      
            return Path.Combine(path, @"ECSChemas\Model");
            }
        #endregion
        }
    }
