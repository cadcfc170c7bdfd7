/*
 * Registers lightweight EC classes for ObjectSettings, ObjectSettingsRule and GeometryAspect. Each
 * class is built once and kept in a static field or base binder. Property reads and writes go
 * through static delegates that cast the instance and pick a member by the PropertyIndex passed as
 * property data. Relationship navigation goes through holder and list delegates that match a
 * relationship name from Constants together with a direction, and they return null or do nothing
 * for anything else. For ObjectSettings, a SnapShot compares item-type instances to detect
 * changes, and ObjectSettingsPersistenceBag carries the custom properties proxy out for saving and
 * back in on load.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.DomainModel.FDO.Proxy;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.ContentManagementModel.EC
{
	#region ObjectSettings

	/// <summary>
	/// Summary description for ECObjectSettingsBinder.
	/// </summary>
	public class ECObjectSettingsBinder
	{
		/// <summary>
		/// Built on the first read of Class and then shared by every ObjectSettings instance, so
		/// every delegate registered on it is static.
		/// </summary>
		static ModelLightweightClass				m_class;

		private const string						CLASS_ObjectSettings			= "ObjectSettings";

		private const string						PROP_ObjectSettingsDescription	= "ObjectSettingsDescription";
		private const string						PROP_ObjectSettingsNamePrefix	= "ObjectSettingsNamePrefix";
		private const string						PROP_ObjectSettingsVisible		= "ObjectSettingsVisible";

		private const string						PROP_ObjectSettingsItemType		= "ObjectSettingsItemType";


		/// <summary>
		/// Each value is given to a LightweightProperty as its property data. The get and set
		/// delegates receive it back as propertyData and cast it to choose a member. Description is
		/// 0, NamePrefix 1, Visible 2 and ItemType 3.
		/// </summary>
		enum PropertyIndex
			{
			Description,
			NamePrefix,
			Visible,
			ItemType,
			}

		/// <summary>
		/// On the first call, creates the class as a child of ECNamedEntityEmbeddedBinder.Class
		/// with ObjectSettings.Create as factory. It then registers the dirty-checking, holder,
		/// list, property and persistence delegates before returning it; later calls return the
		/// same instance.
		/// </summary>
		public static ModelLightweightClass Class
			{
			get 
				{
				if (m_class == null)
					{
					m_class = ModelLightweightClass.Create<ObjectSettings> (CLASS_ObjectSettings, ECNamedEntityEmbeddedBinder.Class, ObjectSettings.Create);
					m_class.SetDirtyCheckingDelegates (GetSnapShot, CopyContent, Dispose);
					m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
					m_class.SetObjectListDelegates (SetObjectListHandler, GetObjectListHandler);

					// A single string type serves three properties, which the string delegates
					// tell apart by PropertyIndex.
					var stringType = new LightweightStringType (GetStringDelegate, SetStringDelegate);

					m_class.Add (new LightweightProperty (PROP_ObjectSettingsDescription, stringType, PropertyIndex.Description));
					m_class.Add (new LightweightProperty (PROP_ObjectSettingsNamePrefix, stringType, PropertyIndex.NamePrefix));

					m_class.Add (new LightweightProperty (PROP_ObjectSettingsItemType, stringType, PropertyIndex.ItemType));

					var booleanType = new LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate);

					m_class.Add (new LightweightProperty (PROP_ObjectSettingsVisible, booleanType, PropertyIndex.Visible));
					m_class.SetPersistenceDelegates (SetPersistentProxy, GetProxyForPersistence);
					}
				return m_class;
				}
			}

		#region IFeatureLightweightProxy Implementations		

		/// <summary>
		/// Receives a bag made by GetProxyForPersistence. A bag whose proxy is null yields a new
		/// empty LightCustomPropertiesProxy, so the object is never given null. The direct casts
		/// throw InvalidCastException if obj or proxy is of another type.
		/// </summary>
		public static void SetPersistentProxy (object obj, RalmeNo.Objects.PersistenceBag proxy)
			{
			ObjectSettings objectSettings = (ObjectSettings)obj;
			ObjectSettingsPersistenceBag settingsProxy = (ObjectSettingsPersistenceBag)proxy;
			objectSettings.SetCustomPropertiesProxy (settingsProxy.CustomPropertiesProxy == null ? new LightCustomPropertiesProxy () : settingsProxy.CustomPropertiesProxy);
			}

		private static PersistenceBag GetProxyForPersistence (object obj)
			{
			return new ObjectSettingsPersistenceBag (((ObjectSettings)obj).CustomPropertiesProxy);
			}

		#endregion

		/// <summary>
		/// Returns IsDisplayable only for Visible; any other index gives false. The &amp;&amp;
		/// short-circuits, so instanceData is read only for Visible.
		/// </summary>
		private static bool GetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
			{
			return (PropertyIndex.Visible == (PropertyIndex)propertyData) && (instanceData as ObjectSettings).IsDisplayable;
			}

		/// <summary>
		/// Writes only Visible and ignores any other index.
		/// </summary>
		private static void SetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
			{
			if (PropertyIndex.Visible == (PropertyIndex)propertyData)
				(instanceData as ObjectSettings).IsDisplayable = value;
			}

		/// <summary>
		/// Visible or an unknown index falls through to string.Empty, not null.
		/// </summary>
		private static string GetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
			{
			switch ((PropertyIndex)propertyData)
				{
				case PropertyIndex.Description:
					return (instanceData as ObjectSettings).Description;
				case PropertyIndex.NamePrefix:
					return (instanceData as ObjectSettings).NamePrefix;
				case PropertyIndex.ItemType:
					return (instanceData as ObjectSettings).ItemTypes;
				}
			return string.Empty;
			}

		/// <summary>
		/// An unmatched index leaves the object unchanged.
		/// </summary>
		private static void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
			{
			switch ((PropertyIndex)propertyData)
				{
				case PropertyIndex.Description:
					(instanceData as ObjectSettings).Description = value;
					break;
				case PropertyIndex.NamePrefix:
					(instanceData as ObjectSettings).NamePrefix = value;
					break;
				case PropertyIndex.ItemType:
					(instanceData as ObjectSettings).ItemTypes = value;
					break;
				}

			}

		/// <summary>
		/// Only the Forward end of REL_Category__ObjectSettings yields a holder, the parent
		/// category. Any other relationship or direction yields null.
		/// </summary>
		static private IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
			{
			IObjectHolder result = null;
			if (relation.RelationshipClass.Name == Constants.REL_Category__ObjectSettings && relation.RelatedDirection == RelatedInstanceDirection.Forward)
				result = (instance as ObjectSettings).ParentCategoryHolder;
			return result;
			}

		static private void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
			{
			if (relation.RelationshipClass.Name == Constants.REL_Category__ObjectSettings && relation.RelatedDirection == RelatedInstanceDirection.Forward)
				(instance as ObjectSettings).ParentCategoryHolder = holder;
			}
			
		/// <summary>
		/// Only the Backward end of REL_ObjectSettings__ApplicationObjectSettings yields a list;
		/// anything else yields null.
		/// </summary>
		static private IList GetObjectListHandler (object instance, DirectedRelationship relation)
			{
			if (relation.RelationshipClass.Name == Constants.REL_ObjectSettings__ApplicationObjectSettings && relation.RelatedDirection == RelatedInstanceDirection.Backward)
				return (instance as ObjectSettings).ApplicationObjectSettingsList;
			return null;
			}
			
		static private void SetObjectListHandler (object instance, DirectedRelationship relation, IList list)
			{
			if (relation.RelationshipClass.Name == Constants.REL_ObjectSettings__ApplicationObjectSettings && relation.RelatedDirection == RelatedInstanceDirection.Backward)
				(instance as ObjectSettings).ApplicationObjectSettingsList = list;
			}

		/// <summary>
		/// Captures item-type state for dirty checking. It keeps a clone of each item-type instance
		/// and the ItemTypes string, and IsDifferent compares them with the live object.
		/// </summary>
		class SnapShot : ObjectSnapShot
			{
			IList<IECInstance>  m_itemTypes;
			string				m_itemTypesValue;

			public SnapShot (ObjectSettings ent)
				{
				this.m_itemTypes = new List<IECInstance> ();

				foreach (var itemType in ent.ItemTypeInstances)
					m_itemTypes.Add (itemType.Clone () as IECInstance);

				this.m_itemTypesValue = ent.ItemTypes;
				}

			/// <summary>
			/// Returns true when the counts differ, when a captured instance finds no equal in the
			/// live set, or when the ItemTypes string differs. Example: two captured and two live
			/// instances where one live property changed makes ContainsSame false, so the result is
			/// true.
			/// </summary>
			public override bool IsDifferent (Object obj)
				{
				ObjectSettings ent = (ObjectSettings)obj;
				if (m_itemTypes.Count != ent.ItemTypeInstances.Count ())
					return true;

				foreach (var itemType in m_itemTypes)
					if (!ContainsSame (itemType, ent.ItemTypeInstances))
						return true;
				if (m_itemTypesValue != ent.ItemTypes)
					return true;

				return false;
				}

			public override void RestoreObjectFrom (Object obj)
				{
				}

			/// <summary>
			/// Matching is by ClassDefinition. Only the first live instance of the same class is
			/// compared, and a property mismatch there returns false without trying later instances
			/// of that class.
			/// </summary>
			bool ContainsSame (IECInstance inst, IEnumerable<IECInstance> instEnumerable)
				{
				foreach (var ioType in instEnumerable)
					{
					if (ioType.ClassDefinition == inst.ClassDefinition)
						{
						// Both instances share this ClassDefinition, so each property name read
						// from ioType also exists on inst.
						foreach (var prop in ioType.ClassDefinition)
							{
							IECPropertyValue val1 = ioType[prop.Name];
							IECPropertyValue val2 = inst[prop.Name];
							if (!AreEqual (val1, val2))
								return false;
							}
						return true;
						}
					}
				return false;
				}

			bool AreEqual (IECPropertyValue val1, IECPropertyValue val2)
				{
				// A calculated property that is not default-value-only counts as equal, so its
				// value alone never reports a change.
				IECInstance calculatedAttr = val1.Property.GetCustomAttributes ("Bentley_Standard_CustomAttributes", "CalculatedECPropertySpecification");
				if (null != calculatedAttr && !(bool)calculatedAttr["IsDefaultValueOnly"].NativeValue)
					return true;

				// Two nulls are equal; exactly one null is a difference.
				if (val1.IsNull && val2.IsNull)
					return true;
				else if (val1.IsNull || val2.IsNull)
					return false;

				// Arrays must both be arrays and have the same count. Each element of val1 is then
				// paired through ElementAt with the val2 element at its ArrayIndex. Example: [1,2]
				// against [1,3] compares 2 with 3 at index 1 and returns false.
				if (val1.IsArray || val2.IsArray)
					{
					if (val1.IsArray != val2.IsArray)
						return false;
					var v1ec = val1.ContainedValues;
					var v2ec = val2.ContainedValues;
					if (v1ec.Count () != v2ec.Count ())
						return false;
					foreach (var v1 in v1ec)
						{
						int index = v1.ArrayIndex;
						var v2 = v2ec.ElementAt (index);
						if (!AreEqual (v1, v2))
							return false;
						}
					}
				else if (val1.IsStruct || val2.IsStruct)
					{
					// Struct members are paired by property name rather than by position, then
					// compared recursively.
					if (val1.IsStruct != val2.IsStruct)
						return false;
					var v1ec = val1.ContainedValues;
					var v2ec = val2.ContainedValues;
					if (v1ec.Count () != v2ec.Count ())
						return false;
					foreach (var v1 in v1ec)
						{
						var v2 = v2ec [v1.Property.Name];
						if (!AreEqual (v1, v2))
							return false;
						}
					}
				else if (val1.IsPrimitive && val2.IsPrimitive)
					{
					// Uses Equals on the boxed native values, so the runtime type must match as
					// well: int 1 and long 1 are unequal.
					return val1.NativeValue.Equals (val2.NativeValue);
					}
				else
					{
					// Any other pairing, such as one primitive and one non-primitive, posts a
					// warning through NotificationManager and counts as equal.
					Bentley.DgnPlatformNET.NotificationManager.OutputMessage (new NotifyMessageDetails (OutputMessagePriority.Warning, "Unsupported Item Type", "Object setting does not support this item type property: " + val1.Type.ToString (), NotifyTextAttributes.Line1, OutputMessageAlert.None));
					return true;
					}
				// Reached after every array element or struct member compared equal.
				return true;
				}
			}


		/// <summary>
		/// Registered as the snapshot delegate; the cast requires an ObjectSettings instance.
		/// </summary>
		static private ObjectSnapShot GetSnapShot (object obj)
			{
			return new SnapShot ((ObjectSettings)obj);
			}
			
		static private void CopyContent (object targetObject, object sourceObject)
			{
			}

		static private void Dispose (object obj)
			{
            }
		}

		
	/// <summary>
	/// Carries the custom properties proxy from GetProxyForPersistence to SetPersistentProxy. The
	/// proxy may be null, and SetPersistentProxy replaces null with an empty proxy.
	/// </summary>
	public class ObjectSettingsPersistenceBag : PersistenceBag
		{
		protected CustomPropertiesProxy				m_customProperties;
		
		public ObjectSettingsPersistenceBag (CustomPropertiesProxy customProperties)
			{
			m_customProperties = customProperties;
			}

		/// <summary>
		/// For subclasses; reads the proxy directly from the entity.
		/// </summary>
		protected ObjectSettingsPersistenceBag (ObjectSettings ent)
			{
			m_customProperties = ent.CustomPropertiesProxy;
			}
            
		public CustomPropertiesProxy CustomPropertiesProxy
			{
			get
				{
				return m_customProperties;
				}
			}
		}

	/// <summary>
	/// Uses the same lazy static pattern for ObjectSettingsRule, derived from ECEntityBinder.Class.
	/// It exposes one hidden Int32 property for the rule state and maps two relationships to
	/// holders.
	/// </summary>
	public class ECObjectSettingsRuleBinder
		{
		private const string				CLASS_ObjectSettingsRule = "ObjectSettingsRule";
		private const string				PROP_ObjectSettingsRule_Activate = "Activate";
		static ModelLightweightClass	m_class;

		enum PropertyIndex
			{
			/// <summary>
			/// The value serves only as the key the Int32 delegates compare against.
			/// </summary>
			Activate = 1,
			}

		public static ModelLightweightClass Class
			{
			get
				{
				if (m_class == null)
					{
					m_class = ModelLightweightClass.Create<ObjectSettingsRule> (CLASS_ObjectSettingsRule, ECEntityBinder.Class, ObjectSettingsRule.Create);

					ECHelpers.SetPreviousClassName (m_class, "FeatureDefinitionRule", "Bentley_Civil__Model_Base.03.01");

					var intType = new LightweightInt32Type (GetInt32Delegate, SetInt32Delegate);
					var property = new LightweightProperty (PROP_ObjectSettingsRule_Activate, intType, PropertyIndex.Activate);
					// Hidden in the property pane, but still read and written through the Int32
					// delegates.
					ECPropertyPane.HideProperty (property, true, true);
					m_class.Add (property);

					m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
					}
				return m_class;
				}
			}

		/// <summary>
		/// Returns RuleState as an int; any other index returns 0.
		/// </summary>
		static int GetInt32Delegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
			{
			if (PropertyIndex.Activate == (PropertyIndex)propertyData)
				return (int) (instanceData as ObjectSettingsRule).RuleState;
			return 0;
			}

		/// <summary>
		/// The enum cast accepts any int, including values with no named RuleState.
		/// </summary>
		static void SetInt32Delegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
			{
			if (PropertyIndex.Activate == (PropertyIndex)propertyData)
				(instanceData as ObjectSettingsRule).RuleState = (RuleState)value;
			}


		//
		// Holder/StorageList helpers
		//
		static private IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
			{
			// Backward on ObjectSettingsRule__ObjectSettings gives the settings holder, and
			// Forward on FeaturizedEntity__ObjectSettingsRule gives the entity holder. Other cases
			// break out and return null.
			IObjectHolder result = null;
			switch (relation.RelationshipClass.Name)
				{
				case Constants.REL_ObjectSettingsRule__ObjectSettings:
					if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
						return (instance as ObjectSettingsRule).ObjectSettingsHolder;
					break;
				case Constants.REL_FeaturizedEntity__ObjectSettingsRule:
					if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
						return (instance as ObjectSettingsRule).FeaturizedEntityHolder;
					break;
				}

			return result;
			}

		/// <summary>
		/// Mirrors GetObjectHolder: the same name and direction pairs decide which holder is
		/// assigned, and anything else is ignored.
		/// </summary>
		static private void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
			{
			switch (relation.RelationshipClass.Name)
				{
				case Constants.REL_ObjectSettingsRule__ObjectSettings:
					if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
						 (instance as ObjectSettingsRule).ObjectSettingsHolder = holder;
					break;
				case Constants.REL_FeaturizedEntity__ObjectSettingsRule:
					if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
						(instance as ObjectSettingsRule).FeaturizedEntityHolder = holder;
					break;
				}

			}
		}
	#endregion ObjectSettings

	#region GeometryAspect
	/// <summary>
	/// The class is built through the ECClassBinder base: DoCreateClass creates it and SetupClass
	/// adds the previous class name and the holder and list delegates.
	/// </summary>
	public class ECGeometryAspectBinder : ECClassBinder<ECGeometryAspectBinder>
		{
		private const string			CLASS_GeometryAspect				= "GeometryAspect";

		protected override string					ClassName					{ get { return CLASS_GeometryAspect; } }

		protected override void DoCreateClass ()
			{
			// Created as abstract, with UnknownSubstitute.Create passed as the factory.
			CreateAbstractClass<GeometryAspect, UnknownSubstitute> (ECNamedEntityEmbeddedBinder.Class, UnknownSubstitute.Create);
			}

		protected override void SetupClass (ModelLightweightClass lwClass)
			{
			ECHelpers.SetPreviousClassName (lwClass, "FeatureDefinition", "Bentley_Civil__Model_Base.03.01");
			lwClass.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
			lwClass.SetObjectListDelegates (SetObjectListHandler, GetObjectListHandler);
			}

		//
		// Holder/StorageList helpers
		//
		static private IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
			{
			IObjectHolder result = null;
			// Only the Forward end of REL_Category__GeometryAspect yields the parent category
			// holder; anything else yields null.
			if (relation.RelationshipClass.Name == Constants.REL_Category__GeometryAspect && relation.RelatedDirection == RelatedInstanceDirection.Forward)
				return (instance as GeometryAspect).ParentCategoryHolder;
			return result;
			}

		static private void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
			{
			if (relation.RelationshipClass.Name == Constants.REL_Category__GeometryAspect && relation.RelatedDirection == RelatedInstanceDirection.Forward)
				(instance as GeometryAspect).ParentCategoryHolder = holder;
			}
	
		/// <summary>
		/// Only the Backward end of either relationship stores a list; other names or directions
		/// leave the aspect unchanged.
		/// </summary>
		static private void SetObjectListHandler (object instance, DirectedRelationship relation, IList list)
			{
			var geomAspect = instance as GeometryAspect;
			switch (relation.RelationshipClass.Name)
				{
				case Constants.REL_GeometryAspectRule__GeometryAspect:
					if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
						 geomAspect.GeometryAspectRulesList = list;
					break;
				case Constants.REL_GeometryAspect__AnnotationGroupReference:
					if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
						geomAspect.AnnotationGroupReferenceList = list;
					break;
				}

			}
			
		/// <summary>
		/// Returns the list stored by SetObjectListHandler for the same name and direction, or null
		/// otherwise.
		/// </summary>
		static private IList GetObjectListHandler (object instance, DirectedRelationship relation)
			{
			var geomAspect = instance as GeometryAspect;
			switch (relation.RelationshipClass.Name)
				{
				case Constants.REL_GeometryAspectRule__GeometryAspect:
					if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
						 return geomAspect.GeometryAspectRulesList;
					break;
				case Constants.REL_GeometryAspect__AnnotationGroupReference:
					if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
						return geomAspect.AnnotationGroupReferenceList;
					break;
				}

			return null;
			}

		/// <summary>
		/// A GeometryAspect whose DomainClass is null and whose apply and template setters return
		/// at once, so applying it to an entity changes nothing.
		/// </summary>
		private sealed class UnknownSubstitute : GeometryAspect
			{
			internal UnknownSubstitute ()
				{
				}

			public override Type DomainClass
				{
				get { return null; }
				}

			internal static UnknownSubstitute Create () { return new UnknownSubstitute (); }

			protected override void ApplyGeometryAspectToObject (IObjectTracker objectSpace, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info)
				{
				return;
				}

			public override void SetDefaultTemplatePath (CivilModel model, string value)
				{
				return;
				}


			public override void SetDefaultTemplate (CivilModel model, ElementTemplate value)
				{
				return;
				}


			public override void SetThreeDTemplatePath (CivilModel model, string value)
				{
				return;
				}


			public override void SetThreeDTemplate (CivilModel model, ElementTemplate value)
				{
				return;
				}

			}
		}
		#endregion
}
