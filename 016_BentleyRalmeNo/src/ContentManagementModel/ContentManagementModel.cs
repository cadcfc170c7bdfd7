using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Model;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.ContentManagementModel {
   ///<summary>The ContentManagementModel class. Represents a civil model that contains the common catalogs of the application:
   ///<list type="bullet">
   ///<item><description>Named ObjectSettings that specify a set of visual and interaction properties for the display of a collection of civil elements</description></item>
   ///<item><description>Named Categories, a hierarchical containers for civil elements and ObjectSettings (utilized to filter elements)</description></item>
   ///<item><description>Named Roles, logical functions of geometric primitives to be displayed and modified by tools.</description></item>
   ///<item><description>Named GeometryAspect, aspects of an element's geometry to be controlled by ObjectSettings</description></item>
   ///</list>
   ///</summary>
   public class ContentManagementModel : DataSetModel {

      /// <summary>Interface to extend GeometryAspect naming mechanism for backward compatibility</summary>
      public interface IGeometryAspectNameExtender {

         /// <summary>return a list of all names that represent the initial name</summary>
         IList<string> GetAlternateNames(string initialName, Type domainClass);

         /// <summary>return the short name corresponding to the GeometryAspect fullName</summary>
         string GetShortName(string fullName);
      }

      ///<summary>Result of a lookup by name.</summary>
      public enum LookupResult {
         NotFound = 0,
         FoundInCurrentModel = 1,
         FoundInLibraryOnly = 2,
      }

      ///<summary>Get the ContentManagementModel from the object space, and return null if it does not exist.</summary>
      public static ContentManagementModel GetContentManagementModelAndAllowDontExist(IObjectSpace objectSpace) {
         // Returns null when the model is absent, instead of creating it or throwing.
         return GetContentManagementModel(objectSpace, GetModelOptions.AllowDoNotExist);
      }

      ///<summary>Get the ContentManagementModel from the object space, and return an exception if it does not exist.</summary>
      public static ContentManagementModel GetContentManagementModelAndCheckIfExist(IObjectSpace objectSpace) {
         return GetContentManagementModel(objectSpace, GetModelOptions.CheckIfExist);
      }

      ///<summary>Get the ContentManagementModel from the object space, and create it if it does not exist.</summary>
      public static ContentManagementModel GetContentManagementModelAndCreateIfDontExist(IObjectSpace objectSpace) {
         return GetContentManagementModel(objectSpace, GetModelOptions.CreateIfNotExist);
      }

      ///<summary>Get the ContentManagementModel from the object space, and create it if it does not exist and the object space is not read only.</summary>
      private static ContentManagementModel GetContentManagementModelAndCreateIfDontExistAndNotReadOnly(IObjectSpace objectSpace) {
         // On a read-only object space, a missing model is not created.
         return GetContentManagementModel(objectSpace, GetModelOptions.CreateIfNotExistAndNotReadOnly());
      }

      ///<summary>Get the ContentManagementModel from an object space.</summary>
      ///<param name="objectSpace">The object space from which to retrieve the content management model.</param>
      ///<param name="opts">The option associated to the retrieval (create, create if not existing, ...)</param>
      public static ContentManagementModel GetContentManagementModel(IObjectSpace objectSpace, GetModelOptions opts) {
         return CivilModel.GetOrCreateDataSetModel<ContentManagementModel>(objectSpace, new ContentManagementModelFactory(), opts);
      }

      ///<summary> Get a factory for the IContentManagementModel </summary>
      public static IDataSetModelFactory<ContentManagementModel> GetFactory() {
         return new ContentManagementModelFactory();
      }

      internal class ContentManagementModelFactory : IDataSetModelFactory<ContentManagementModel> {
         ContentManagementModel IDataSetModelFactory<ContentManagementModel>.CreateDataSetModel() {
            ContentManagementModel model = new ContentManagementModel();
            // The factory fills every holder with a fresh empty name set. A model made through
            // Create() keeps empty holders until those are assigned.
            model.Initiialize();
            return model;
         }
      }

      // the category holder is not transient 
      private IObjectHolder m_categoryNameSetHolder = new ObjectHolder();
      private IObjectHolder m_categoryObjectSettingsNameSetHolder = new ObjectHolder();
      private IObjectHolder m_categoryAnnotationDefinitionNameSetHolder = new ObjectHolder();
      private IObjectHolder m_categoryAnnotationGroupNameSetHolder = new ObjectHolder();
      private IObjectHolder m_categoryRoleNameSetHolder = new ObjectHolder();
      private IObjectHolder m_categoryLabelDefinitionNameSetHolder = new ObjectHolder();
      private IObjectHolder m_objectSettingsNameSetHolder = new ObjectHolder();
      private IObjectHolder m_roleNameSetHolder = new ObjectHolder();
      private IObjectHolder m_geometryAspectNameSetHolder = new ObjectHolder();
      private IObjectHolder m_annotationGroupNameSetHolder = new ObjectHolder();
      private IObjectHolder m_annotationDefinitionNameSetHolder = new ObjectHolder();
      private IObjectHolder m_labelDefinitionNameSetHolder = new ObjectHolder();
      private string m_name;
      /// <summary>
      /// These static fields are shared by every ContentManagementModel in the process. The
      /// locators and resolver hold only the last function registered.
      /// </summary>
      private static ObjectSettingsDescriptor s_activeObjectSettings;
      private static bool s_objectSettingsOverride;
      private static LocateGeometryAspect? s_geometryAspectLocator;
      private static LocateObjectSettings? s_objectSettingsLocator;
      private static LocateAnnotationGroup? s_annotationGroupLocator;
      private static LocateLabelDefinition? s_labelDefinitionLocator;
      private static ResolveObjectSettingsName? s_objectSettingsNameResolver;
      /// <summary>
      /// Returns null when no active settings descriptor has been set.
      /// </summary>
      public static string ActiveObjectSettingsName { get { return s_activeObjectSettings == null ? null : s_activeObjectSettings.ObjectSettingsName!; } }

      /// <summary>Get or set if an override of the ObjectSettings should be performed for display style using ObjectSetting</summary>
      public static bool ObjectSettingsOverride { get { return s_objectSettingsOverride; } set { s_objectSettingsOverride = value; } }

      /// <summary>the active object settings</summary>
      internal static ObjectSettingsDescriptor? ActiveObjectSettingsDescriptor { get { return s_activeObjectSettings; } set { s_activeObjectSettings = value; } }

      public CategoryNameSet? CategoryNameSet { get { return m_categoryNameSetHolder.ObjectReference as CategoryNameSet; } }
      public CategoryNameSet? CategoryObjectSettingsNameSet { get { return m_categoryObjectSettingsNameSetHolder.ObjectReference as CategoryNameSet; } }
      public CategoryNameSet? CategoryAnnotationDefinitionNameSet { get { return m_categoryAnnotationDefinitionNameSetHolder.ObjectReference as CategoryNameSet; } }
      public CategoryNameSet? CategoryAnnotationGroupNameSet { get { return m_categoryAnnotationGroupNameSetHolder.ObjectReference as CategoryNameSet; } }
      public CategoryNameSet? CategoryRoleNameSet { get { return m_categoryRoleNameSetHolder.ObjectReference as CategoryNameSet; } }
      public CategoryNameSet? CategoryLabelDefinitionNameSet { get { return m_categoryLabelDefinitionNameSetHolder.ObjectReference as CategoryNameSet; } }

      // category holder is not transient
      internal IObjectHolder CategoryNameSetHolder { get => m_categoryNameSetHolder; set => m_categoryNameSetHolder = value; }
      internal IObjectHolder CategoryObjectSettingsNameSetHolder { get => m_categoryObjectSettingsNameSetHolder; set => m_categoryObjectSettingsNameSetHolder = value; }
      internal IObjectHolder CategoryAnnotationDefinitionNameSetHolder { get => m_categoryAnnotationDefinitionNameSetHolder; set => m_categoryAnnotationDefinitionNameSetHolder = value; }
      internal IObjectHolder CategoryAnnotationGroupNameSetHolder { get => m_categoryAnnotationGroupNameSetHolder; set => m_categoryAnnotationGroupNameSetHolder = value; }
      internal IObjectHolder CategoryRoleNameSetHolder { get => m_categoryRoleNameSetHolder; set => m_categoryRoleNameSetHolder = value; }
      internal IObjectHolder CategoryLabelDefinitionNameSetHolder { get => m_categoryLabelDefinitionNameSetHolder; set => m_categoryLabelDefinitionNameSetHolder = value; }

      public ObjectSettingsNameSet? ObjectSettingsNameSet { get { return m_objectSettingsNameSetHolder.ObjectReference as ObjectSettingsNameSet; } }

      // ObjectSettings holder
      internal IObjectHolder ObjectSettingsNameSetHolder { get => m_objectSettingsNameSetHolder; set => m_objectSettingsNameSetHolder = value; }
      internal RoleNameSet? RoleNameSet { get { return m_roleNameSetHolder.ObjectReference as RoleNameSet; } }

      internal IObjectHolder RoleNameSetHolder { get => m_roleNameSetHolder; set => m_roleNameSetHolder = value; }
      internal IEnumerable<ObjectSettings> ObjectSettingsList {
         get {
            foreach (ObjectSettings objectSettings in ObjectSettingsNameSet!) {
               // Only settings with no parent category are yielded. Settings filed under a
               // category are left out.
               if (objectSettings is not null and { ParentCategory: null }) {
                  yield return objectSettings;
               }
            }
         }
      }

      public GeometryAspectNameSet? GeometryAspectNameSet { get { return m_geometryAspectNameSetHolder.ObjectReference as GeometryAspectNameSet; } }

      // GeometryAspect holder
      internal IObjectHolder GeometryAspectNameSetHolder { get => m_geometryAspectNameSetHolder; set => m_geometryAspectNameSetHolder = value; }
      internal IEnumerable<GeometryAspect> GeometryAspects {
         get {
            // A missing name set yields an empty sequence instead of throwing.
            if (GeometryAspectNameSet is null) {
            } else foreach (GeometryAspect geometryAspect in GeometryAspectNameSet) {
                  // Only aspects with no parent category are yielded.
                  if (geometryAspect is not null and { ParentCategory: null }) {
                     yield return geometryAspect;
                  }
               }
         }
      }

      public AnnotationGroupNameSet? AnnotationGroupNameSet { get { return m_annotationGroupNameSetHolder.ObjectReference as AnnotationGroupNameSet; } }

      // AnnotationGroup holder
      internal IObjectHolder AnnotationGroupNameSetHolder { get => m_annotationGroupNameSetHolder; set => m_annotationGroupNameSetHolder = value; }

      // AnnotationDefinition holder
      public AnnotationDefinitionNameSet? AnnotationDefinitionNameSet { get { return m_annotationDefinitionNameSetHolder.ObjectReference as AnnotationDefinitionNameSet; } }
      internal IObjectHolder AnnotationDefinitionNameSetHolder { get => m_annotationDefinitionNameSetHolder; set => m_annotationDefinitionNameSetHolder = value; }

      // LabelDefinition holder
      public LabelDefinitionNameSet? LabelDefinitionNameSet { get { return m_labelDefinitionNameSetHolder.ObjectReference as LabelDefinitionNameSet; } }
      internal IObjectHolder LabelDefinitionNameSetHolder { get => m_labelDefinitionNameSetHolder; set => m_labelDefinitionNameSetHolder = value; }

      public System.Collections.Generic.IEnumerable<Role> RoleList {
         get {
            foreach (Role role in RoleNameSet!) {
               // Only roles with no parent category are yielded.
               if (role is not null and { ParentCategory: null }) {
                  yield return role;
               }
            }
         }
      }

      ///<summary>Return the content management model name.</summary>
      public string? Name { set { m_name = value; } get { return m_name; } }
      private bool m_isDisplayable = true;

      ///<summary>Gets a value indicating whether object of this model should be displayed.</summary>
      public bool IsDisplayable { get { return m_isDisplayable; } set { m_isDisplayable = value; } }

      protected ContentManagementModel() { }
      internal static ContentManagementModel Create() => new();

      private void Initiialize() {
         // All six category root sets are created separately, so each item kind has its own
         // category tree.
         m_categoryNameSetHolder.ObjectReference = CategoryNameSet.Create();
         m_categoryObjectSettingsNameSetHolder.ObjectReference = CategoryNameSet.Create();
         m_categoryAnnotationDefinitionNameSetHolder.ObjectReference = CategoryNameSet.Create();
         m_categoryAnnotationGroupNameSetHolder.ObjectReference = CategoryNameSet.Create();
         m_categoryRoleNameSetHolder.ObjectReference = CategoryNameSet.Create();
         m_categoryLabelDefinitionNameSetHolder.ObjectReference = CategoryNameSet.Create();

         m_objectSettingsNameSetHolder.ObjectReference = ObjectSettingsNameSet.Create();
         m_roleNameSetHolder.ObjectReference = RoleNameSet.Create();

         m_geometryAspectNameSetHolder.ObjectReference = GeometryAspectNameSet.Create();

         m_annotationGroupNameSetHolder.ObjectReference = AnnotationGroupNameSet.Create();
         m_annotationDefinitionNameSetHolder.ObjectReference = AnnotationDefinitionNameSet.Create();

         m_labelDefinitionNameSetHolder.ObjectReference = LabelDefinitionNameSet.Create();
      }

      #region ObjectSettings
      ///<summary>Add an ObjectSettings to this model.</summary>
      ///<param name="name">Name ofthe ObjectSettings</param>
      ///<param name="domainClass">The domain type of the associated GeometryAspect</param>
      ///<param name="category">Category of the ObjectSettings</param>
      public ObjectSettings AddObjectSettings(string name, System.Type domainClass, Category category) {
         ApplicationObjectSettingsProvider provider = ContentManagementProviders.Instance.GetApplicationObjectSettingsProvider(domainClass);

         // Adding goes through a factory wrapping the provider picked by domainClass. A null
         // provider gives settings without application-specific data.
         ObjectSettings objectSettings = ObjectSettingsNameSet!.Add(name, new ObjectSettingsFactory(provider));
         // The new item is linked to the category only when both exist. A null category leaves it
         // with no category.
         if (objectSettings != null && category != null)
         {
            category.ObjectSettings.Add(objectSettings); //add the result to the category
         }

         return objectSettings;
      }

      internal class ObjectSettingsFactory : ObjectSettingsNameSet.ObjectSettingsFactory {
         private ApplicationObjectSettingsProvider? m_provider;

         public ObjectSettingsFactory(ApplicationObjectSettingsProvider? provider) : base() { m_provider = provider; }

         public override ApplicationObjectSettings? CreateApplicationObjectSettings() {
            // Without a provider, no application ObjectSettings is created.
            if (m_provider != null) {
               return m_provider.CreateApplicationObjectSettings();
            } else return null;
         }

         public override string ProviderName {
            // Without a provider, the provider name is empty.
            get { return m_provider is not null ? m_provider.Name : string.Empty; }
         }

         public override string Suffix {
            get { return string.Empty; }
         }
      }

      ///<summary> Copy an ObjectSettings from a library. (just used internally), return the copied ObjectSettings. </summary>
      public static ObjectSettings? AddObjectSettingsFromLibrary(IObjectTracker targetObjectSpace, ContentManagementModel model, IObjectTracker libraryObjectSpace, ObjectSettings objectSettings) {
         // A null settings object, or one with a null or empty name, yields null with nothing
         // added.
         if (objectSettings?.Name is null or { Length: 0 })
            return null;

         // if already there just return it
         if (model.ObjectSettingsNameSet!.ExistName(objectSettings.Name)) {
            return model.GetObjectSettings(objectSettings.Name);
         }

         // create category
         Category category = null;
         if (objectSettings.ParentCategory is not null)
            category = AddCategoryFromLibrary(targetObjectSpace, model, objectSettings.ParentCategory, CategoryType.ObjectSettings);

         // add without application specific provider
         ObjectSettings result = model.AddObjectSettings(objectSettings.Name, null!, category);
         // The name set is persisted before CopyFrom, so the new entry is tracked before its
         // content is filled in. The result is persisted again afterwards.
         targetObjectSpace.PersistChanges(result.NamedEntitySet); // Warning!!! may be removed

         if (result is not null) {
            result.CopyFrom(targetObjectSpace, model, libraryObjectSpace, objectSettings);
         }
         targetObjectSpace.PersistChanges(result);
         return result;
      }

      ///<summary> Get the object/model for a given ObjectSettings, allows to find things not copied in the current target.(just used internally) </summary>
      private static LookupResult TryGetObjectSettingsObjectTracker(ContentManagementModel model, ObjectSettings objectSettings, out IObjectTracker objectTracker) {
         // The out tracker stays null unless the registered locator supplies one.
         objectTracker = null;
         if (objectSettings == null) {
            return LookupResult.NotFound;
         }
         if (model.ObjectSettingsNameSet!.ExistName(objectSettings.Name)) {
            return LookupResult.FoundInCurrentModel;
         } else if (s_objectSettingsLocator != null) {
            ObjectSettings objectSettingsTmp = null;
            if (s_objectSettingsLocator(objectSettings.Name, out objectTracker, out objectSettingsTmp)) {
               return LookupResult.FoundInLibraryOnly;
            }
         }
         return LookupResult.NotFound;
      }

      ///<summary> Copy an ObjectSettings from a library. (just used internally), return the copied ObjectSettings. </summary>
      public static ObjectSettings AddObjectSettingsFromLibrary(IObjectTracker targetObjectSpace, ContentManagementModel model, ObjectSettings objectSettings) {
         LookupResult result = TryGetObjectSettingsObjectTracker(model, objectSettings, out IObjectTracker objectTracker);
         // When the item already exists locally, the target doubles as the library argument. The
         // four-argument overload then just returns the existing item by name.
         if (result == LookupResult.FoundInCurrentModel) {
            return AddObjectSettingsFromLibrary(targetObjectSpace, model, targetObjectSpace, objectSettings!);
         }else if(result == LookupResult.FoundInLibraryOnly) {
            return AddObjectSettingsFromLibrary(targetObjectSpace, model, objectTracker, objectSettings!);
         }
         return null;
      }

      ///<summary> Copy an ObjectSettings from a library. (just used internally), return the copied ObjectSettings. </summary>
      public static ObjectSettings AddObjectSettingsFromLibrary(IObjectSpace objectSpace, IObjectTracker libraryObjectSpace, ObjectSettings objectSettings) {
         ContentManagementModel targetModel = ContentManagementModel.GetContentManagementModelAndCreateIfDontExistAndNotReadOnly(objectSpace);
         return AddObjectSettingsFromLibrary(objectSpace, targetModel, libraryObjectSpace, objectSettings);
      }

      /// <summary>
      /// Returns true when a library holds the named settings, and outputs the library space with
      /// the item found there.
      /// </summary>
      public delegate bool LocateObjectSettings(string name, out IObjectTracker libraryObjectSpace, out ObjectSettings objectSettings); //name is supposed to be a fullname
      ///<summary>Register a method that allows to locate Object Settings not available in an ObjectSpace expected to access it.</summary>
      public static void RegisterLocateObjectSettingsFunction(LocateObjectSettings function) {
         s_objectSettingsLocator = function;
      }

      ///<summary> Get an ObjectSettings for a given name without copying it into the current target. </summary>
      public static LookupResult TryGetObjectSettingsByNameAndDoNotCopyInCurrent(ContentManagementModel model, string objectSettingsName, out IObjectTracker objectTracker, out ObjectSettings objectSettings) {
         objectTracker = null;
         objectSettings = null;

         // A null or empty name is rejected before either the model or the locator is consulted.
         if(string.IsNullOrEmpty(objectSettingsName))
            return LookupResult.NotFound;

         if (model.ObjectSettingsNameSet!.ExistName(objectSettingsName)) {
            objectSettings = model.ObjectSettingsNameSet.Get(objectSettingsName);
            return LookupResult.FoundInCurrentModel;
         } else if (s_objectSettingsLocator != null) {
            if (s_objectSettingsLocator(objectSettingsName, out objectTracker, out objectSettings)) {
               return LookupResult.FoundInLibraryOnly;
            }
         }
         return LookupResult.NotFound;
      }

      ///<summary> Get an ObjectSettings from a supposed valid object space and its associated CivilModel. </summary>
      public static bool TryGetObjectSettingsByName(IObjectTracker objectSpace, CivilModel civilModel, string objectSettingsName, out ObjectSettings objectSettings) {
         // The model is created only when writable. On a read-only space a missing model makes the
         // lookup return false.
         ContentManagementModel model = civilModel.GetOrCreateDataSetModel<ContentManagementModel>(objectSpace, GetFactory(), !objectSpace.IsReadOnly(civilModel));

         if (model is not null) {
            // A library-only hit is copied into the current model only when the space is writable.
            // On a read-only space the method falls through and returns false, even though the
            // library has the item.
            LookupResult result = TryGetObjectSettingsByNameAndDoNotCopyInCurrent(model, objectSettingsName, out IObjectTracker tracker, out ObjectSettings objectSettingsTmp);
            if (objectSettingsTmp is not null) {
               if (result == LookupResult.FoundInLibraryOnly) {
                  if (!objectSpace.IsReadOnly(civilModel)) {
                     objectSettings = AddObjectSettingsFromLibrary(objectSpace as IObjectSpace, model, tracker, objectSettingsTmp);
                     return true;
                  }
               }else if(result == LookupResult.FoundInCurrentModel) {
                  objectSettings = objectSettingsTmp;
                  return true;
               }
            }
         }
         objectSettings = null;
         return false;
      }

      ///<summary> Get an ObjectSettings from a supposed valid object space. </summary>
      public static bool TryGetObjectSettingsByName(IObjectSpace objectSpace, string objectSettingsName, out ObjectSettings objectSettings) {
         CivilModel civilModel = CivilModel.GetCivilModelAndCreateIfDontExistAndNotReadOnly(objectSpace);
         if(civilModel is not null) {
            return TryGetObjectSettingsByName(objectSpace, civilModel, objectSettingsName, out objectSettings);
         }
         objectSettings = null;
         return false;
      }

      /// <summary>
      /// Returns true and sets longName when the short name resolves for the given domain type.
      /// </summary>
      public delegate bool ResolveObjectSettingsName(string shortName, Type type, out string longName); //shortName is the object name eventually without Model (for Civil dg deposit/disposal), type is the AppDomainType of interest
      ///<summary> Register a method to resolve Short Name into Full Name. </summary>
      public static void RegisterResolveObjectSettingsNameFunction(ResolveObjectSettingsName function) {
         s_objectSettingsNameResolver = function;
      }

      ///<summary> Get an ObjectSettings fullname from a shortName. </summary>
      public static bool TryGetObjectSettingsLongNameFromShortName(IObjectTracker objectSpace, CivilModel civilModel, string shortName, Type type, out string longName) {
         longName = string.Empty;
         if (String.IsNullOrEmpty(shortName)) return false;
         // A name that already contains a backslash is treated as a full name and returned
         // unchanged, with no lookup.
         if (shortName.Contains("\\")) {
            longName = shortName;
            return true;
         } else {
            if (civilModel is not null) {
               // The model is created on demand only when the object space is writable for this
               // civil model.
               ContentManagementModel model = civilModel.GetOrCreateDataSetModel<ContentManagementModel>(objectSpace, GetFactory(), !objectSpace.IsReadOnly(civilModel));
               if (model != null) {
                  foreach (ObjectSettings objectSettings in model.ObjectSettingsNameSet!) {
                     // A null type matches every ObjectSettings. Otherwise only settings carrying
                     // that application domain type are compared. The first short-name match wins.
                     if (type is null || objectSettings.ContainsApplicationDomainType(type)) {
                        if (shortName == objectSettings.ShortName) {
                           longName = objectSettings.Name;
                           return true;
                        }
                     }
                  }
               }
            }
            // The registered resolver is consulted only when the model has no match; without a
            // resolver the result is false with an empty longName.
            if (s_objectSettingsNameResolver != null) {
               return s_objectSettingsNameResolver(shortName, type, out longName);
            }
         }
         return false;
      }

      ///<summary>Get an ObjectSettings from its name.</summary>
      public ObjectSettings GetObjectSettings(string name) {
         return ObjectSettingsNameSet!.Get(name);
      }

      ///<summary>Remove an ObjectSettings from its name.</summary>
      public void DeleteObjectSettings(string name, Category category)
      {
         ObjectSettings? objectSettings = ObjectSettingsNameSet!.Get(name);
         if (objectSettings is null)
            return;

         // A null category skips the unlinking step, so the item is only removed if no category
         // references it at all.
         if (category is not null)
            category.ObjectSettings.Remove(objectSettings);

         // The item is unlinked from the category first, so that category no longer counts as a
         // reference. The item leaves the name set only when no category tree still holds it.
         if (!IsObjectSettingsReferenced(objectSettings, null!))
         {
            ObjectSettingsNameSet.Remove(objectSettings.Name!);
         }
      }
      #endregion

      #region GeometryAspect
      private static IGeometryAspectNameExtender? s_geometryAspectExtender;
      public static void RegisterGeometryAspectNameExtender(IGeometryAspectNameExtender geometryAspectExtender) {
         s_geometryAspectExtender = geometryAspectExtender;
      }
      public delegate GeometryAspect LocateGeometryAspect(System.Collections.Generic.IList<string> featureName);
      public static void RegisterLocateGeometryAspectFunction(LocateGeometryAspect function) {
         s_geometryAspectLocator = function;
      }
      /// <summary>
      /// With no extender registered, the alternates list holds just the given name.
      /// </summary>
      public static IList<string> GetAlternateNames(string geometryAspectName, Type? domainClass) {
         if (s_geometryAspectExtender != null) {
            return s_geometryAspectExtender.GetAlternateNames(geometryAspectName, domainClass!);
         }
         List<string> l = new();
         l.Add(geometryAspectName);
         return l;
      }
      /// <summary>
      /// With no extender registered, the full name is returned unchanged as the short name.
      /// </summary>
      public static string? GetShortName(string? fullName) {
         if (s_geometryAspectExtender != null) {
            return s_geometryAspectExtender.GetShortName(fullName!);
         }
         return fullName;
      }

      ///<summary> Copy a GeometryAspect from a library into the model of the object space, return the copied GeometryAspect. </summary>
      public static GeometryAspect AddGeometryAspectFromLibrary(IObjectSpace objectSpace, GeometryAspect geometryAspect) {
         // A NullGeometryAspect is returned as is, without fetching or creating a model.
         if (geometryAspect is NullGeometryAspect) {
            return geometryAspect;
         }
         ContentManagementModel targetModel = GetContentManagementModelAndCreateIfDontExistAndNotReadOnly(objectSpace);
         return AddGeometryAspectFromLibrary(objectSpace, targetModel, geometryAspect);
      }

      ///<summary> Copy a GeometryAspect from a library. (just used internally), return the copied GeometryAspect. </summary>
      public static GeometryAspect AddGeometryAspectFromLibrary(IObjectTracker objectSpace, ContentManagementModel model, GeometryAspect geometryAspect) {
         // A null name yields null. Unlike the other copy methods, an empty name is not rejected
         // here.
         if (geometryAspect.Name == null)
            return null;

         // if already there just return it
         IList<string> alternates = GetAlternateNames(geometryAspect.Name, geometryAspect.DomainClass);
         // An existing aspect counts as the same only if its name is one of the alternate names
         // and its DomainClass is identical. The same name under another domain class gets a
         // separate copy.
         foreach (GeometryAspect existing in model.GeometryAspectNameSet!) {
            if (alternates.Contains(existing.Name) && existing.DomainClass == geometryAspect.DomainClass) {
               return existing;
            }
         }

         // Referenced annotation groups are copied before the aspect itself, so they already exist
         // in the target when CopyFrom links them.
         foreach (AnnotationGroupReference annotationGroupRef in geometryAspect.AnnotationGroupReferences) {
            AddAnnotationGroupFromLibrary(objectSpace, model, annotationGroupRef, null);
         }

         // create category
         Category category = null;
         if (geometryAspect.ParentCategory != null)
            category = AddCategoryFromLibrary(objectSpace, model, geometryAspect.ParentCategory, CategoryType.GeometryAspect);

         GeometryAspect result = model.AddGeometryAspect(geometryAspect.Name, geometryAspect.DomainClass, category);
         // The name set is persisted before CopyFrom, and the filled aspect is persisted after it.
         objectSpace.PersistChanges(result.NamedEntitySet);

         if (result is not null) {
            result.CopyFrom(model, geometryAspect);
         }
         objectSpace.PersistChanges(result);
         return result;
      }

      /// <summary>Get an GeometryAspect for a given name.</summary>
      public static LookupResult TryGetGeometryAspectByNameAndDoNotCopyInCurrent(ContentManagementModel model, string geometryAspectName, Type domainClass, out GeometryAspect geometryAspect) {
         geometryAspect = null;
         if (geometryAspectName == null) {
            return LookupResult.NotFound;
         }
         // Every alternate name is tried in list order against the local set. Only if none exists
         // is the locator given the whole list.
         IList<string> alternates = GetAlternateNames(geometryAspectName, domainClass);
         foreach (string name in alternates) {
            if (model.GeometryAspectNameSet!.ExistName(name)) {
               geometryAspect = model.GeometryAspectNameSet.Get(name);
               return LookupResult.FoundInCurrentModel;
            }
         }
         if (s_geometryAspectLocator != null) {
            geometryAspect = s_geometryAspectLocator(alternates);
            if (geometryAspect != null) {
               return LookupResult.FoundInLibraryOnly;
            }
         }
         return LookupResult.NotFound;
      }

      /// <summary>Add a GeometryAspect to this model.</summary>
      public GeometryAspect AddGeometryAspect(string name, Type domainClass, Category category) {
         // The provider chosen from domainClass creates the concrete aspect and supplies the name
         // suffix used by the factory.
         GeometryAspectProvider provider = ContentManagementProviders.Instance.GetGeometryAspectProvider(domainClass);

         GeometryAspect geometryAspect = GeometryAspectNameSet!.Add(name, new GeometryAspectFactory(provider));
         if (geometryAspect != null && category != null) {
            category.GeometryAspects.Add(geometryAspect); //add the result to the category
         }
         return geometryAspect;
      }

      private class GeometryAspectFactory : GeometryAspectNameSet.GeometryAspectFactory {
         private GeometryAspectProvider? m_provider;
         public GeometryAspectFactory(GeometryAspectProvider? provider) : base() { m_provider = provider; }
         public override GeometryAspect? CreateGeometryAspect() {
            // With no provider, the factory creates nothing and returns null.
            if (m_provider != null) {
               return m_provider.CreateGeometryAspect();
            }
            return null;
         }
         public override string Suffix {
            // The suffix comes straight from the provider passed to the constructor.
            get { return m_provider!.NameSuffix; }
         }
      }

      /// <summary>Get an GeometryAspect for a given name.</summary>
      public GeometryAspect? GetGeometryAspect(string name) {
         return GeometryAspectNameSet!.Get(name);
      }

      ///<summary>Remove a GeometryAspect from its name.</summary>
      public void DeleteGeometryAspect(string name, Category category)
      {
         GeometryAspect? geometryAspect = GeometryAspectNameSet!.Get(name);
         if (geometryAspect is null)
            return;

         if (category is not null)
            category.GeometryAspects.Remove(geometryAspect);

         // The item is removed from GeometryAspectNameSet only when no category under the general
         // CategoryNameSet still lists it.
         if (!IsGeometryAspectReferenced(geometryAspect, null))
         {
            GeometryAspectNameSet.Remove(geometryAspect.Name!);
         }
      }
      #endregion

      #region AnnotationGroup

      ///<summary>Add an AnnotationGroup to this model.</summary>
      ///<param name="name">Name of the AnnotationGroup to add</param>
      ///<param name="category">Category of the AnnotationGroup</param>
      public AnnotationGroup AddAnnotationGroup(string name, Category category) {
         AnnotationGroup annotationGroup = AnnotationGroupNameSet!.Add(name);
         if (annotationGroup != null && category != null) {
            category.AnnotationGroups.Add(annotationGroup); //add the result to the category
         }

         return annotationGroup;
      }

      ///<summary>Get an AnnotationGroup from its name.</summary>
      public AnnotationGroup GetAnnotationGroup(string name) {
         return AnnotationGroupNameSet!.Get(name);
      }

      ///<summary> Copy an AnnotationGroup from a library. (just used internally), return the copied AnnotationGroup </summary>
      public static AnnotationGroup AddAnnotationGroupFromLibrary(IObjectTracker targetObjectSpace, ContentManagementModel model, AnnotationGroup annotationGroup) {
         // The group is wrapped in an AnnotationGroupReference, so the reference-based overload
         // can also process role overrides. No localizer is passed, so a read-only target fails
         // silently.
         return AddAnnotationGroupFromLibrary(targetObjectSpace, model, new AnnotationGroupReference("??", annotationGroup!), null);
      }

      internal static AnnotationGroup AddAnnotationGroupFromLibrary(IObjectTracker targetObjectSpace, ContentManagementModel model, AnnotationGroupReference annotationGroupRef , IStringLocalizer localizer = null) {
         if (annotationGroupRef == null)
            return null;
         AnnotationGroup annotationGroup = annotationGroupRef.AnnotationGroup;
         if(annotationGroup == null)
            return null;
         if (string.IsNullOrEmpty(annotationGroup.Name))
            return null;

         // if already there just return it
         if (model.AnnotationGroupNameSet!.ExistName(annotationGroup.Name))
         {
            return model.GetAnnotationGroup(annotationGroup.Name);
         }
         // A read-only target cannot receive the copy. A warning is shown only when a localizer is
         // given, and null is returned either way.
         if (targetObjectSpace.IsReadOnly(model))
         {
            if (localizer is not null)
            {
               string message = string.Format(localizer.GetLocalizedString("AnnotationGroupNotInReferenceModel"),
                  annotationGroup.Name);
               string description = string.Format(localizer.GetLocalizedString(
                  "AnnotationGroupNotInReferenceModelDetailed"), annotationGroup.Name);
               Bentley.DgnPlatformNET.NotificationManager.OutputMessage(new NotifyMessageDetails(
                  OutputMessagePriority.Warning,message,description, (NotifyTextAttributes)1, OutputMessageAlert.None));
            }
            return null;
         }
         // create category first
         foreach (AnnotationDefinition annotationDef in annotationGroup.AnnotationDefinitions)
         {
            // first add any roledependencies
            foreach (Role role in annotationGroupRef.GetOrCreateRoleOverride(annotationDef).Roles)
            {
               AddRoleFromLibrary(targetObjectSpace, model, role);
            }
            AddAnnotationDefinitionFromLibrary(targetObjectSpace, model, annotationDef);
         }

         Category category = null;
         if (annotationGroup.ParentCategory != null)
            category = AddCategoryFromLibrary(targetObjectSpace, model, annotationGroup.ParentCategory, CategoryType.AnnotationGroup);

         // add without application specific provider
         AnnotationGroup result = model.AddAnnotationGroup(annotationGroup.Name, category);
         // The whole model is persisted here, not only the name set, before the group's content is
         // copied.
         targetObjectSpace.PersistChanges(model);

         if (result is not null) {
            result.CopyFrom(model, annotationGroup, targetObjectSpace);
         }
         return result;
      }

      public delegate bool LocateAnnotationGroup(string name, out IObjectTracker libraryObjectSpace, out AnnotationGroup annotationGroup); //name is supposed to be a fullname
      ///<summary>Register a method that allows to locate Annotation Groups not available in an ObjectSpace expected to access it.</summary>
      public static void RegisterLocateAnnotationGroupFunction(LocateAnnotationGroup function) {
         s_annotationGroupLocator = function;
      }

      ///<summary> Get an AnnotationGroup for a given name without copying it into the current target. </summary>
      private static LookupResult TryGetAnnotationGroupByNameAndDoNotCopyInCurrent(ContentManagementModel model, string name, out IObjectTracker objectTracker, out AnnotationGroup annotationGroup) {
         objectTracker = null;
         annotationGroup = null;

         // A null or empty name is rejected before either the model or the locator is consulted.
         if (string.IsNullOrEmpty(name))
            return LookupResult.NotFound;

         if (model.AnnotationGroupNameSet!.ExistName(name)) {
            annotationGroup = model.AnnotationGroupNameSet.Get(name);
            return LookupResult.FoundInCurrentModel;
         }

         if (s_annotationGroupLocator != null) {
            if (s_annotationGroupLocator(name, out objectTracker, out annotationGroup!)) {
               return LookupResult.FoundInLibraryOnly;
            }
         }
         return LookupResult.NotFound;
      }

      ///<summary> Get an AnnotationGroup for a given name. </summary>
      public static bool TryGetAnnotationGroupByName(IObjectTracker objectSpace, CivilModel civilModel, string name, out AnnotationGroup annotationGroup) {
         ContentManagementModel model = civilModel.GetOrCreateDataSetModel<ContentManagementModel>(objectSpace, GetFactory(), !objectSpace.IsReadOnly(civilModel));
         if (model is not null) {
            LookupResult result = TryGetAnnotationGroupByNameAndDoNotCopyInCurrent(model, name, out IObjectTracker tracker, out AnnotationGroup annotationGroupTmp);
            if (annotationGroupTmp is not null) {
               if (result == LookupResult.FoundInLibraryOnly) {
                  if (!objectSpace.IsReadOnly(civilModel)) {
                     // A library-only group is copied only when the space is writable, and is
                     // wrapped in a new reference. A read-only space returns false.
                     annotationGroup = AddAnnotationGroupFromLibrary(objectSpace as IObjectSpace, model, new AnnotationGroupReference("??", annotationGroupTmp));
                     return true;
                  }
               } else if (result == LookupResult.FoundInCurrentModel) {
                  annotationGroup = annotationGroupTmp;
                  return true;
               }
            }
         }
         annotationGroup = null;
         return false;
      }

      ///<summary> Get an AnnotationGroup for a given name. </summary>
      public static bool TryGetAnnotationGroupByName(IObjectSpace objectSpace, string name, out AnnotationGroup annotationGroup) {
         CivilModel civilModel = CivilModel.GetCivilModelAndCreateIfDontExistAndNotReadOnly(objectSpace);
         if (civilModel is not null) {
            return TryGetAnnotationGroupByName(objectSpace, civilModel, name, out annotationGroup);
         }
         annotationGroup = null;
         return false;
      }

      ///<summary>Remove an AnnotationGroup from its name.</summary>
      public void DeleteAnnotationGroup(string name, Category category)
      {
         AnnotationGroup? annotationGroup = AnnotationGroupNameSet!.Get(name);
         if (annotationGroup is null)
            return;

         if (category is not null)
            category.AnnotationGroups.Remove(annotationGroup);

         // The item is removed from AnnotationGroupNameSet only when no category in the
         // annotation-group category tree still lists it.
         if (!IsAnnotationGroupReferenced(annotationGroup, null))
         {
            AnnotationGroupNameSet.Remove(annotationGroup.Name!);
         }
      }

      #endregion

      #region AnnotationDefinition

      ///<summary>Add an AnnotationDefinition to this model.</summary>
      ///<param name="name">Name of the AnnotationDefinition</param>
      ///<param name="category">Category of the AnnotationDefinition</param>
      public AnnotationDefinition AddAnnotationDefinition(string name, Category category) {
         AnnotationDefinition annotationDefinition = AnnotationDefinitionNameSet!.Add(name);
         if (annotationDefinition != null && category != null) {
            category.AnnotationDefinitions.Add(annotationDefinition); //add the result to the category
         }

         return annotationDefinition;
      }


      ///<summary>Get an AnnotationDefinition from its name.</summary>
      public AnnotationDefinition GetAnnotationDefinition(string name) {
         return AnnotationDefinitionNameSet!.Get(name);
      }

      ///<summary> Copy an AnnotationDefinition from a library. (just used internally), return the copied AnnotationDefinition </summary>
      public static AnnotationDefinition AddAnnotationDefinitionFromLibrary(IObjectTracker targetObjectSpace, ContentManagementModel model, AnnotationDefinition annotationDefinition) {
         // A null definition, or one with an empty name, yields null with nothing added.
         if (annotationDefinition == null)
            return null;

         if (string.IsNullOrEmpty(annotationDefinition.Name))
            return null;

         // if already there just return it
         if (model.AnnotationDefinitionNameSet!.ExistName(annotationDefinition.Name)) {
            return model.GetAnnotationDefinition(annotationDefinition.Name);
         }

         // create category first
         Category category = null;
         if (annotationDefinition.ParentCategory != null)
            category = AddCategoryFromLibrary(targetObjectSpace, model, annotationDefinition.ParentCategory, CategoryType.AnnotationDefinition);

         // add the new annotation definition
         AnnotationDefinition result = model.AddAnnotationDefinition(annotationDefinition.Name, category);
         // For definitions, CopyFrom runs before the name set is persisted. This is the reverse of
         // the ObjectSettings and GeometryAspect paths.
         if (result is not null) {
            result.CopyFrom(model, annotationDefinition);
         }
         targetObjectSpace.PersistChanges(result.NamedEntitySet);
         return result;
      }
      #endregion

      #region Role

      ///<summary>Get a Role from its name creates it if it does not already exist.</summary>
      public Role GetRoleAndAddIfNotExist(string name) {
         // Get-or-add, so the method returns a non-null role for any name the set accepts.
         if (!RoleNameSet!.ExistName(name)) {
            RoleNameSet.Add(name);
         }

         return RoleNameSet.Get(name)!;
      }

      ///<summary>Add a Role to this model.</summary>
      ///<param name="name">Name of the Role</param>
      ///<param name="category">Category of the Role</param>
      public Role AddRole(string name, Category? category) {
         Role role = RoleNameSet!.Add(name);
         if (role != null && category != null) {
            category.Roles.Add(role); //add the result to the category
         }

         return role;
      }

      ///<summary>Get a Role from its name, return null if no rule with that name exists.</summary>
      public Role? GetRole(string name) {
         return RoleNameSet!.Get(name);
      }

      ///<summary>Remove a role from its name.</summary>
      public void DeleteRole(string name, Category category)
      {
         Role? role = RoleNameSet!.Get(name);
         if (role is null)
            return;

         if (category is not null)
            category.Roles.Remove(role);

         // The item is removed from RoleNameSet only when the reference scan finds no category
         // still listing it.
         if (!IsRoleReferenced(role, null))
         {
            RoleNameSet.Remove(role.Name!);
         }
      }

      ///<summary> Copy a Role from a library. (just used internally), return the copied Role </summary>
      public static Role AddRoleFromLibrary(IObjectTracker targetObjectSpace, ContentManagementModel model, Role role) {
         // A null role, or one with an empty name, yields null. A role that already exists is
         // returned without copying.
         if (role == null)
            return null;

         if (string.IsNullOrEmpty(role.Name))
            return null;

         // if already there just return it
         if (model.RoleNameSet!.ExistName(role.Name)) {
            return model.GetRole(role.Name);
         }

         // create category first
         Category category = null;
         if (role.ParentCategory != null)
            category = AddCategoryFromLibrary(targetObjectSpace, model, role.ParentCategory, CategoryType.Role);

         // add the new role
         Role result = model.AddRole(role.Name, category);
         // CopyFrom runs before persistence here as well.
         if (result is not null) {
            result.CopyFrom(model, role);
         }
         targetObjectSpace.PersistChanges(result.NamedEntitySet); // Warning!!! may be removed // not sure we don't want that level of saving
         return result;
      }
      #endregion

      ///<summary>Remove an AnnotationDefinition from its name.</summary>
      public void DeleteAnnotationDefinition(string name, Category category)
      {
         AnnotationDefinition? annotationDefinition = AnnotationDefinitionNameSet!.Get(name);
         if (annotationDefinition is null)
            return;

         if (category is not null)
            category.AnnotationDefinitions.Remove(annotationDefinition);

         // The item is removed from AnnotationDefinitionNameSet only when no category in the
         // annotation-definition category tree still lists it.
         if (!IsAnnotationDefinitionReferenced(annotationDefinition, null))
         {
            AnnotationDefinitionNameSet.Remove(annotationDefinition.Name!);
         }
      }

      #region LabelDefinition

      ///<summary>Add a LabelDefinition to this model.</summary>
      ///<param name="name">Name of the label definition</param>
      ///<param name="category">Category to add the label definition</param>
      public LabelDefinition AddLabelDefinition(string name, Category category) {
         LabelDefinition? labelDefinition = LabelDefinitionNameSet!.Add(name);
         if (labelDefinition != null && category != null) {
            category.LabelDefinitions.Add(labelDefinition); //add the result to the category
         }

         return labelDefinition!;
      }

      ///<summary>Get a LabelDefinition from its name.</summary>
      public LabelDefinition? GetLabelDefinition(string name) {
         return LabelDefinitionNameSet!.Get(name);
      }

      ///<summary>Remove an LabelDefinition from its name.</summary>
      public void DeleteLabelDefinition(string name, Category category) {
         LabelDefinition labelDefinition = LabelDefinitionNameSet!.Get(name);
         if (labelDefinition == null)
            return;

         if (category != null)
            category.LabelDefinitions.Remove(labelDefinition);
         // The item is removed from LabelDefinitionNameSet only when no category in the
         // label-definition category tree still lists it.
         if (!IsLabelDefinitionReferenced(labelDefinition, null)) {
            LabelDefinitionNameSet.Remove(labelDefinition.Name!);
         }
      }

      ///<summary> Copy a LabelDefinition from a library. (just used internally), return the copied LabelDefinition </summary>
      public static LabelDefinition AddLabelDefinitionFromLibrary(IObjectTracker targetObjectSpace, ContentManagementModel model, LabelDefinition? labelDefinition) {
         // A null label definition, or one with an empty name, yields null. An existing name is
         // returned without copying.
         if (labelDefinition == null)
            return null;

         if (string.IsNullOrEmpty(labelDefinition.Name))
            return null;

         // if already there just return it
         if (model.LabelDefinitionNameSet!.ExistName(labelDefinition.Name)) {
            return model.GetLabelDefinition(labelDefinition.Name);
         }

         // create category first
         Category category = null;
         if (labelDefinition.ParentCategory != null)
            category = AddCategoryFromLibrary(targetObjectSpace, model, labelDefinition.ParentCategory, CategoryType.LabelDefinition);

         // add the new label definition
         LabelDefinition result = model.AddLabelDefinition(labelDefinition.Name, category);
         if (result is not null) {
            result.CopyFrom(model, labelDefinition);
         }
         targetObjectSpace.PersistChanges(result.NamedEntitySet); // Warning!!! may be removed
         return result;
      }

      public delegate bool LocateLabelDefinition(string name, out IObjectTracker libraryObjectSpace, out LabelDefinition? labelDefinition); //name is supposed to be a fullname
      ///<summary>Register a method that allows to locate Label Definitions not available in an ObjectSpace expected to access it.</summary>
      public static void RegisterLocateLabelDefinitionFunction(LocateLabelDefinition function) {
         s_labelDefinitionLocator = function;
      }

      ///<summary> Get an LabelDefinition for a given name without copying it into the current target. </summary>
      private static LookupResult TryGetLabelDefinitionByNameAndDoNotCopyInCurrent(ContentManagementModel? model, string name, out IObjectTracker objectTracker, out LabelDefinition? labelDefinition) {
         objectTracker = null;
         labelDefinition = null;
         if (string.IsNullOrEmpty(name))
            return LookupResult.NotFound;
         // This null-safe check lets a null model, or a model without a label name set, fall
         // through to the locator instead of throwing.
         if (model?.LabelDefinitionNameSet?.ExistName(name) == true) {
            labelDefinition = model.LabelDefinitionNameSet.Get(name);
            return LookupResult.FoundInCurrentModel;
         } else if (s_labelDefinitionLocator != null) {
            if (s_labelDefinitionLocator(name, out objectTracker, out labelDefinition)) {
               return LookupResult.FoundInLibraryOnly;
            }
         }
         return LookupResult.NotFound;
      }

      ///<summary> Get an LabelDefinition for a given name. </summary>
      public static bool TryGetLabelDefinitionByName(IObjectTracker objectSpace, CivilModel civilModel, string name, out LabelDefinition labelDefinition) {
         ContentManagementModel model = civilModel.GetOrCreateDataSetModel<ContentManagementModel>(objectSpace, GetFactory(), !objectSpace.IsReadOnly(civilModel));
         if (model is not null) {
            LookupResult result = TryGetLabelDefinitionByNameAndDoNotCopyInCurrent(model, name, out IObjectTracker tracker, out LabelDefinition? labelDefinitionTmp);
            if (labelDefinitionTmp is not null) {
               if (result == LookupResult.FoundInLibraryOnly) {
                  // A library hit is copied only when the space is writable. Otherwise the method
                  // returns false.
                  if (!objectSpace.IsReadOnly(civilModel)) {
                     labelDefinition = ContentManagementModel.AddLabelDefinitionFromLibrary(objectSpace as IObjectSpace, model, labelDefinitionTmp);
                     return true;
                  }
               } else if (result == LookupResult.FoundInCurrentModel) {
                  labelDefinition = labelDefinitionTmp;
                  return true;
               }
            }
         }
         labelDefinition = null;
         return false;
      }

      ///<summary> Get an LabelDefinition for a given name. </summary>
      public static bool TryGetLabelDefinitionByName(IObjectSpace objectSpace, string name, out LabelDefinition labelDefinition) {
         CivilModel civilModel = CivilModel.GetCivilModelAndCreateIfDontExistAndNotReadOnly(objectSpace);
         if (civilModel is not null) {
            return TryGetLabelDefinitionByName(objectSpace, civilModel, name, out labelDefinition);
         }
         labelDefinition = null;
         return false;
      }
      #endregion

      #region Category

      ///<summary> Copy a Category and its parents from a library. (just used internally), return the copied Category </summary>
      public static Category AddCategoryFromLibrary(IObjectTracker objectSpace, ContentManagementModel model, Category category, CategoryType categoryType) {
         Category parentResult = null;
         // Category parents are copied first, recursively, so each ancestor exists in the target
         // before its child is placed. For a library chain A > B > C, A is found or added in the
         // root set, then B in A's child set, then C in B's child set.
         Category parentCategory = (category.NamedEntitySet as CategoryNameSet).ParentCategory;
         if (parentCategory != null) {
            parentResult = AddCategoryFromLibrary(objectSpace, model, parentCategory, categoryType);
         }

         CategoryNameSet nameSet;
         // Only a category with no parent goes into a root set, and the root set is chosen by
         // categoryType. Any CategoryType not listed here, GeometryAspect included, falls back to
         // the general CategoryNameSet.
         if (parentResult == null) {
            switch (categoryType) {
               case CategoryType.ObjectSettings:
                  nameSet = model.CategoryObjectSettingsNameSet;
                  break;
               case CategoryType.AnnotationGroup:
                  nameSet = model.CategoryAnnotationGroupNameSet;
                  break;
               case CategoryType.AnnotationDefinition:
                  nameSet = model.CategoryAnnotationDefinitionNameSet;
                  break;
               case CategoryType.Role:
                  nameSet = model.CategoryRoleNameSet;
                  break;
               case CategoryType.LabelDefinition:
                  nameSet = model.CategoryLabelDefinitionNameSet;
                  break;
               default:
                  nameSet = model.CategoryNameSet;
                  break;
            }
         } else {
            // A nested category always goes into the child set of its already-copied parent, never
            // into a root set.
            nameSet = parentResult.ChildCategoryNameSet;
         }

         Category result;
         // Matching by name makes repeated copies reuse the same category instead of adding a
         // duplicate. Only a newly added category causes its name set to be persisted.
         if (nameSet.ExistName(category.Name)) {
            result = nameSet.Get(category.Name);
         } else {
            result = nameSet.Add(category.Name);
            objectSpace.PersistChanges(result.NamedEntitySet);
         }
         return result;
      }

      /// <summary>
      /// Empties a category: each item is unlinked from it and dropped from the model only when no
      /// other category still references it. A null category does nothing.
      /// </summary>
      public void DeleteCategory(Category? category)
      {
         if (category is null)
            return;

         if (category.ObjectSettings is not null)
         {
            // The loop runs backwards because DeleteObjectSettings removes the entry from this
            // same list. Going forwards would skip the element that shifts into the removed slot.
            for (int ii = category.ObjectSettings.Count - 1; ii >= 0; ii--)
            {
               if (category.ObjectSettings[ii] is ObjectSettings os)
                  DeleteObjectSettings(os.Name!, category);
            }
         }

         if (category.GeometryAspects is not null)
         {
            // The loop runs backwards for the same reason: DeleteGeometryAspect removes the entry
            // from category.GeometryAspects during the loop.
            for (int ii = category.GeometryAspects.Count - 1; ii >= 0; ii--)
            {
               if (category.GeometryAspects[ii] is GeometryAspect ga)
                  DeleteGeometryAspect(ga.Name!, category);
            }
         }

         if (category.AnnotationGroups is not null)
         {
            // The loop runs backwards because DeleteAnnotationGroup shrinks
            // category.AnnotationGroups while it is being walked.
            for (int ii = category.AnnotationGroups.Count - 1; ii >= 0; ii--)
            {
               if (category.AnnotationGroups[ii] is AnnotationGroup ag)
                  DeleteAnnotationGroup(ag.Name!, category);
            }
         }

         if (category.AnnotationDefinitions is not null)
         {
            // The loop runs backwards because DeleteAnnotationDefinition shrinks
            // category.AnnotationDefinitions while it is being walked.
            for (int ii = category.AnnotationDefinitions.Count - 1; ii >= 0; ii--)
            {
               if (category.AnnotationDefinitions[ii] is AnnotationDefinition ad)
                  DeleteAnnotationDefinition(ad.Name!, category);
            }
         }

         if (category.LabelDefinitions is not null)
         {
            // The loop runs backwards because DeleteLabelDefinition shrinks
            // category.LabelDefinitions while it is being walked.
            for (int ii = category.LabelDefinitions.Count - 1; ii >= 0; ii--)
            {
               if (category.LabelDefinitions[ii] is LabelDefinition ld)
                  DeleteLabelDefinition(ld.Name!, category);
            }
         }

         if (category.Roles is not null)
         {
            // The loop runs backwards because DeleteRole shrinks category.Roles while it is being
            // walked.
            for (int ii = category.Roles.Count - 1; ii >= 0; ii--)
            {
               if (category.Roles[ii] is Role role)
                  DeleteRole(role.Name!, category);
            }
         }

         // Child categories are emptied after this category's own items, recursively down the
         // whole subtree. The category objects themselves are not removed from any name set here.
         if (category.ChildCategoryNameSet is not null)
         {
            foreach (Category childCategory in category.ChildCategoryNameSet)
            {
               DeleteCategory(childCategory);
            }
         }
      }
      #endregion


      #region Utilities
      /// <summary>
      /// A null category means scan every root category of this kind. A non-null category means
      /// check it and all of its descendants. The method returns true at the first category that
      /// contains the item.
      /// </summary>
      private bool IsObjectSettingsReferenced(ObjectSettings objectSettings, Category category) {
         if (category == null) {
            // initial check asked on complete content
            foreach (Category cat in CategoryObjectSettingsNameSet!) {
               if (IsObjectSettingsReferenced(objectSettings, cat))
                  return true;
            }
         } else {
            // local selective check asked
            if (category.ObjectSettings.Contains(objectSettings))
               return true;
            foreach (Category childCategory in category.ChildCategoryNameSet!) {
               if (IsObjectSettingsReferenced(objectSettings, childCategory))
                  return true;
            }
         }
         return false;
      }

      /// <summary>
      /// Same scheme as above, but for geometry aspects, walked from the general CategoryNameSet
      /// roots.
      /// </summary>
      private bool IsGeometryAspectReferenced(GeometryAspect geometryAspect, Category category) {
         if (category == null) {
            // initial check asked on complete content
            foreach (Category cat in CategoryNameSet!) {
               if (IsGeometryAspectReferenced(geometryAspect, cat))
                  return true;
            }
         } else {
            // local selective check asked
            if (category.GeometryAspects.Contains(geometryAspect))
               return true;
            foreach (Category childCategory in category.ChildCategoryNameSet!) {
               if (IsGeometryAspectReferenced(geometryAspect, childCategory))
                  return true;
            }
         }
         return false;
      }

      /// <summary>
      /// Same scheme as above, but for annotation groups, walked from
      /// CategoryAnnotationGroupNameSet roots.
      /// </summary>
      private bool IsAnnotationGroupReferenced(AnnotationGroup annotationGroup, Category category) {
         if (category == null) {
            // initial check asked on complete content
            foreach (Category cat in CategoryAnnotationGroupNameSet!) {
               if (IsAnnotationGroupReferenced(annotationGroup, cat))
                  return true;
            }
         } else {
            // local selective check asked
            if (category.AnnotationGroups.Contains(annotationGroup))
               return true;
            foreach (Category childCategory in category.ChildCategoryNameSet!) {
               if (IsAnnotationGroupReferenced(annotationGroup, childCategory))
                  return true;
            }
         }
         return false;
      }

      /// <summary>
      /// Same scheme as above, but for annotation definitions, walked from
      /// CategoryAnnotationDefinitionNameSet roots.
      /// </summary>
      private bool IsAnnotationDefinitionReferenced(AnnotationDefinition annotationDefinition, Category category) {
         if (category == null) {
            // initial check asked on complete content
            foreach (Category cat in CategoryAnnotationDefinitionNameSet!) {
               if (IsAnnotationDefinitionReferenced(annotationDefinition, cat))
                  return true;
            }
         } else {
            // local selective check asked
            if (category.AnnotationDefinitions.Contains(annotationDefinition))
               return true;
            foreach (Category childCategory in category.ChildCategoryNameSet!) {
               if (IsAnnotationDefinitionReferenced(annotationDefinition, childCategory))
                  return true;
            }
         }
         return false;
      }

      /// <summary>
      /// Same null-means-all-roots scheme, applied to the Roles list of each category.
      /// </summary>
      private bool IsRoleReferenced(Role role, Category category) {
         if (category == null) {
            // initial check asked on complete content
            foreach (Category cat in CategoryRoleNameSet!) {
               if (IsRoleReferenced(role, cat))
                  return true;
            }
         } else {
            // local selective check asked
            if (category.Roles.Contains(role))
               return true;
            foreach (Category childCategory in category.ChildCategoryNameSet!) {
               if (IsRoleReferenced(role, childCategory))
                  return true;
            }
         }
         return false;
      }

      /// <summary>
      /// Same scheme as above, but for label definitions, walked from
      /// CategoryLabelDefinitionNameSet roots.
      /// </summary>
      private bool IsLabelDefinitionReferenced(LabelDefinition labelDefinition, Category category) {
         if (category == null) {
            // initial check asked on complete content
            foreach (Category cat in CategoryLabelDefinitionNameSet!) {
               if (IsLabelDefinitionReferenced(labelDefinition, cat))
                  return true;
            }
         } else {
            // local selective check asked
            if (category.LabelDefinitions.Contains(labelDefinition))
               return true;
            foreach (Category childCategory in category.ChildCategoryNameSet!) {
               if (IsLabelDefinitionReferenced(labelDefinition, childCategory))
                  return true;
            }
         }
         return false;
      }
      #endregion

      #region Categories

      ///<summary> Access On top content management model object only.</summary>
      public IEnumerable<ObjectSettings> ObjectSettingsEnumerable {
         get {
            foreach (ObjectSettings objectSettings in ObjectSettingsNameSet!) {
               // Unlike ObjectSettingsList, this includes settings whose parent is a category;
               // only null entries are skipped.
               if (objectSettings != null) {
                  yield return objectSettings;
               }
            }
         }
      }

      #endregion
   }

}
