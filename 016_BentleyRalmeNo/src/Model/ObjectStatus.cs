using System;
using System.Collections;
using System.Collections.Generic;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
	/// <summary>
	/// Class for ObjectStatusCategory
	/// </summary>
	public class ObjectStatusCategory : Entity
	{
		/// <summary>
		/// Specifies the category of the ObjectStatusCategory
		/// </summary>
		public enum ObjectStatusCategoryType : int
		{
			/// <summary>
			/// Errors should have an Error CategoryType
			/// </summary>
			Error = 1,

			/// <summary>
			/// Warnings should have an Warning CategoryType
			/// </summary>
			Warning = 2,

			/// <summary>
			/// Informational should have an Information CategoryType
			/// </summary>
			Information = 3,

			/// <summary>
			/// Microstation should have a Microstation CategoryType
			/// </summary>
			Microstation = 4,

			/// <summary>
			/// A construction the geometry rules rejected
			/// </summary>
			ConstructionRejected = 5,

			/// <summary>
			/// A problem met while processing terrain data
			/// </summary>
			DataProcessing = 6,

			/// <summary>
			/// A design that does not meet its criteria (the geometry model's slope monitor)
			/// </summary>
			UnsatisfiedDesign = 7
		}

		/// <summary>
		/// Private unparameterized constructor that is the base class of all of the rules
		/// </summary>
		private ObjectStatusCategory()
			: base()
		{
		}
		internal static ObjectStatusCategory Create()
		{
			return new ObjectStatusCategory();
		}
		/// <summary>
		/// Constructor that takes a ObjectStatusCategoryType
		/// </summary>
		/// <param name="categoryType">The ObjectStatusCategoryType</param>
		internal ObjectStatusCategory(OptionEntry<ObjectStatusCategoryType> categoryType)
			: base()
		{
			this.m_categoryType = categoryType;
		}

		private OptionEntry<ObjectStatusCategoryType> m_categoryType;
		/// <summary>
		/// An untyped list; GetStatusObjects casts each entry to ObjectStatus, so any other object
		/// stored here through StatusObjects makes that cast fail.
		/// </summary>
		private IList m_statusObjects = new ArrayList();
		private bool m_visible = true;

		/// <summary>
		/// Gets and Sets the Object Status Category Type
		/// </summary>
		public OptionEntry<ObjectStatusCategoryType> CategoryType
		{
			get
			{
				return m_categoryType;
			}
			internal set
			{
				m_categoryType = value;
			}
		}

		/// <summary>
		/// Gets and Sets the visibility of the object status category
		/// </summary>
		public bool Visible
		{
			get
			{
				return m_visible;
			}
			set
			{
				m_visible = value;
			}
		}

		/// <summary>
		/// Adds a new Object Status to the collection of Object Statuses.
		/// </summary>
		/// <param name="applicationId">Application Id string specifying the object source (an application or rule engine</param>
		/// <param name="objectName">Object Name specifying the original object.  For errors this would be appropriately Error, Warning, Information.</param>
		/// <param name="shortMessage">The Short Message</param>
		/// <param name="longMessage">The Long Message</param>
		/// <returns>The new Object Status</returns>
		public ObjectStatus AddObjectStatus(string applicationId, string objectName, string shortMessage, string longMessage)
		{
			ObjectStatus returnObj = new ObjectStatus(applicationId, objectName, shortMessage, longMessage);

			m_statusObjects.Add(returnObj);

			return returnObj;
		}
		
		/// <summary>
		/// Gets the collection of status objects
		/// </summary>
		public List<ObjectStatus> GetStatusObjects()
		{
			// Returns a new list, so callers can add or remove entries without changing this
			// category's own collection.
			List<ObjectStatus> retList = new List<ObjectStatus>();
			foreach (ObjectStatus statusObject in m_statusObjects)
			{
				retList.Add(statusObject);
			}
			return retList;
		}

		/// <summary>
		/// The setter swaps the whole backing list, and AddObjectStatus then appends to the new
		/// list.
		/// </summary>
		internal IList StatusObjects
		{
			get { return m_statusObjects; }
			set { m_statusObjects = value; }
		}
		/// <summary>
		/// Gets the ObjectStatusCategory for a specified objectSpace and categoryType combination
		/// </summary>
		/// <param name="objectSpace">The objectSpace containising the objects</param>
		/// <param name="categoryType">The Category Type</param>
		/// <returns>The Object Status Category</returns>
		public static ObjectStatusCategory GetObjectStatusCategory(IObjectSpace objectSpace, OptionEntry<ObjectStatusCategoryType> categoryType)
		{
			ObjectStatusCategory retStatusCategory = null;

			// Get the Civil Model from the object space
			CivilModel civilModel = CivilModel.GetCivilModelAndAllowDontExist(objectSpace);

			switch (categoryType.Value)
			{
				case (ObjectStatusCategoryType.Error):
					{
						if (civilModel != null)
						{
							retStatusCategory = civilModel.ErrorsCategory;
						}
						break;
					}
				case (ObjectStatusCategoryType.Warning):
					{
						if (civilModel != null)
						{
							retStatusCategory = civilModel.WarningsCategory;
						}
						break;
					}
				case (ObjectStatusCategoryType.Information):
					{
						if (civilModel != null)
						{
							retStatusCategory = civilModel.InformationCategory;
						}
						break;
					}
				case (ObjectStatusCategoryType.Microstation):
					{
						// If this object changed from another source, there could be more
						// than one object that meets the category type.  We only need to find
						// one of the categories.
						if (civilModel != null)
						{
							foreach (ObjectStatusCategory objStatusCategory in objectSpace.GetObjectSet(typeof(ObjectStatusCategory)))
							{
								// Keeps the last match found, not the first, when several
								// Microstation categories exist.
								if (objStatusCategory.CategoryType.Value == ObjectStatusCategoryType.Microstation)
								{
									retStatusCategory = objStatusCategory;
								}
							}
						}
						if (retStatusCategory == null)
						{
							// The new category is returned but not added to the object space here,
							// so repeated calls without a civil model give a separate object each
							// time.
							retStatusCategory = CreateObjectStatusCategory(categoryType);
						}
						break;
					}
			}

			// Stays null for a category value outside the four handled cases.
			return retStatusCategory;
		}

		private static ObjectStatusCategory CreateObjectStatusCategory(OptionEntry<ObjectStatusCategoryType> categoryType)
		{
			return new ObjectStatusCategory(categoryType);
		}
	}

	/// <summary>
	/// The values stored in an ECEnumeration need to be integers, so we're stuck with this.
	/// </summary>
	public class CustomPropertyExtension
	{
		#region Privates

        /// <summary>
        /// CustomPropertyExtension
        /// </summary>
		private const string CUSTOMATTRCLASS_CustomPropertyExtension = "CustomPropertyExtension";
        /// <summary>
        /// DefaultValue
        /// </summary>
		private const string CUSTOMATTR_DefaultValue = "DefaultValue";
		/// <summary>
		/// Property names in the custom attribute; the Get and Set methods below must use these
		/// same names.
		/// </summary>
		private const string CUSTOMATTR_DoubleFormatType = "DoubleFormatType";
		private const string CUSTOMATTR_EnumeratedList = "EnumeratedList";
		private const string CUSTOMATTR_NextListID = "NextListID";

		#endregion

		/// <summary>
		/// Specifies how a double property value is formatted
		/// </summary>
		public enum DoubleFormatType : int
		{
			/// <summary>
			/// Specifies a normal formatting string
			/// </summary>
			Normal = 0,
			/// <summary>
			/// Specifies a distance formatting string
			/// </summary>
			Distance = 1,
			/// <summary>
			/// Specifies an angle formatting string
			/// </summary>
			Angle = 2,
			/// <summary>
			/// Specifies a direction formatting string
			/// </summary>
			Direction = 3,
			/// <summary>
			/// Specifies a slope formatting string
			/// </summary>
			Slope = 4
		}







		private CustomPropertyExtension()
		{
		}

		internal static ECClass Class
		{
			get
			{
				// Builds a new class definition on each read, holding one string default value, an
				// integer format type, a string list and an integer next id.
				ECClass ecDef = new ECClass(CUSTOMATTRCLASS_CustomPropertyExtension);
				ecDef.IsCustomAttribute = true;
				ecDef.IsDomainClass = true;
				ecDef.Add(new ECProperty(CUSTOMATTR_DefaultValue, ECObjects.ECObjects.StringType));
				ecDef.Add(new ECProperty(CUSTOMATTR_DoubleFormatType, ECObjects.ECObjects.IntegerType));
				ecDef.Add(new ECProperty(CUSTOMATTR_EnumeratedList, ECObjects.ECObjects.StringType));
				ecDef.Add(new ECProperty(CUSTOMATTR_NextListID, ECObjects.ECObjects.IntegerType));
				return ecDef;
			}
		}

		/// <summary>
		/// Default value
		/// </summary>
		public static string GetDefaultValue(IECProperty property)
		{
			// Returns an empty string when the property has no extension attribute or no stored
			// default.
			string retVal = "";
			IECInstance customAttr = property.GetCustomAttributes(CUSTOMATTRCLASS_CustomPropertyExtension);
			if (customAttr != null)
			{
				IECPropertyValue value = customAttr.GetPropertyValue(CUSTOMATTR_DefaultValue);
				if (value != null && !value.IsNull)
				{
					retVal = value.StringValue;
				}
			}
			return retVal;
		}

		/// <summary>
		/// Default value
		/// </summary>
		public static void SetDefaultValue(IECSchema schema, IECProperty property, string value)
		{
			// An empty value is ignored, so this method cannot clear a stored default; a null
			// value throws here.
			if (value.Length > 0)
			{
				IECInstance customAttr = property.GetCustomAttributes(CUSTOMATTRCLASS_CustomPropertyExtension);
				if (customAttr == null)
				{
					// Requires the schema to hold the CustomPropertyExtension class; otherwise
					// GetClass gives nothing to create an instance from.
					customAttr = schema.GetClass(CUSTOMATTRCLASS_CustomPropertyExtension).CreateInstance();
				}
				customAttr.SetAsString(CUSTOMATTR_DefaultValue, value);
				// The attribute is set back on the property after the change, so a newly created
				// instance is attached.
				property.SetCustomAttribute(customAttr);
			}
		}

		/// <summary>
		/// DoubleFormatType value
		/// </summary>
		public static DoubleFormatType GetDoubleFormatType(IECProperty property)
		{
			// Normal is returned when nothing is stored.
			DoubleFormatType retVal = DoubleFormatType.Normal;
			IECInstance customAttr = property.GetCustomAttributes(CUSTOMATTRCLASS_CustomPropertyExtension);
			if (customAttr != null)
			{
				IECPropertyValue value = customAttr.GetPropertyValue(CUSTOMATTR_DoubleFormatType);
				if (value != null && !value.IsNull)
				{
					// An integer stored outside 0 to 4 still casts to a DoubleFormatType value
					// with no named member.
					retVal = (DoubleFormatType)value.NativeValue;
				}
			}
			return retVal;
		}

		/// <summary>
		/// DoubleFormatType value
		/// </summary>
		public static void SetDoubleFormatType(IECSchema schema, IECProperty property, DoubleFormatType value)
		{
			IECInstance customAttr = property.GetCustomAttributes(CUSTOMATTRCLASS_CustomPropertyExtension);
			if (customAttr == null)
			{
				customAttr = schema.GetClass(CUSTOMATTRCLASS_CustomPropertyExtension).CreateInstance();
			}
			// Stored as the enum's integer, written as a string; for example Angle is written as
			// "2".
			customAttr.SetAsString(CUSTOMATTR_DoubleFormatType, ((int)value).ToString());
			property.SetCustomAttribute(customAttr);
		}

		/// <summary>
		/// NextListID value
		/// </summary>
		public static int GetNextListID(IECProperty property)
		{
			// Zero is returned when no next id is stored.
			int retVal = 0;
			IECInstance customAttr = property.GetCustomAttributes(CUSTOMATTRCLASS_CustomPropertyExtension);
			if (customAttr != null)
			{
				IECPropertyValue value = customAttr.GetPropertyValue(CUSTOMATTR_NextListID);
				if (value != null && !value.IsNull)
				{
					retVal = (int)value.NativeValue;
				}
			}
			return retVal;
		}

		/// <summary>
		/// NextListID value
		/// </summary>
		public static void SetNextListID(IECSchema schema, IECProperty property, int value)
		{
			IECInstance customAttr = property.GetCustomAttributes(CUSTOMATTRCLASS_CustomPropertyExtension);
			if (customAttr == null)
			{
				customAttr = schema.GetClass(CUSTOMATTRCLASS_CustomPropertyExtension).CreateInstance();
			}
			customAttr.SetAsString(CUSTOMATTR_NextListID, value.ToString());
			property.SetCustomAttribute(customAttr);
		}

		/// <summary>
		/// EnumeratedList value
		/// </summary>
		public static string GetEnumeratedList(IECProperty property)
		{
			string retVal = "";
			IECInstance customAttr = property.GetCustomAttributes(CUSTOMATTRCLASS_CustomPropertyExtension);
			if (customAttr != null)
			{
				IECPropertyValue value = customAttr.GetPropertyValue(CUSTOMATTR_EnumeratedList);
				if (value != null && !value.IsNull)
				{
					// The direct cast expects the stored value to be a string.
					retVal = (string)value.NativeValue;
				}
			}
			return retVal;
		}

		/// <summary>
		/// EnumeratedList value
		/// </summary>
		public static void SetEnumeratedList(IECSchema schema, IECProperty property, string value)
		{
			IECInstance customAttr = property.GetCustomAttributes(CUSTOMATTRCLASS_CustomPropertyExtension);
			if (customAttr == null)
			{
				customAttr = schema.GetClass(CUSTOMATTRCLASS_CustomPropertyExtension).CreateInstance();
			}
			customAttr.SetAsString(CUSTOMATTR_EnumeratedList, value);
			property.SetCustomAttribute(customAttr);
		}
	}

	/// <summary>
	/// Class for base rule interast
	/// </summary>
	public abstract class BaseRuleInterest
	{
		/// <summary>
		/// Method for use of derived classes
		/// </summary>
		/// <param name="tag"></param>
		protected abstract void _SetTag(int tag);

		/// <summary>
		/// Method for use of derived classes
		/// </summary>
		protected abstract int _GetTag();

		/// <summary>
		/// Method for use of derived classes to set the tag.
		/// </summary>
		/// <param name="tag">The integer associated with the tag</param>
		internal void SetTag(int tag)
		{
			// Lets only this assembly change the tag, while derived classes decide how it is
			// stored.
			this._SetTag(tag);
		}

		/// <summary>
		/// Gets the Tag associated with the object, if any.
		/// </summary>
		public int Tag
		{
			get { return this._GetTag(); }
		}

		/// <summary>
		/// Method for use of derived classes to set the referenced object.
		/// </summary>
		/// <param name="obj">An object that will be referenced by its tag</param>
		protected abstract void SetReferencedObject(Entity obj);

		/// <summary>
		/// Gets or Sets the referenced object, if any.
		/// </summary>
		public Entity ReferencedObject
		{
			get { return this.GetReferencedObject(); }
			internal set { this.SetReferencedObject(value); }
		}

		/// <summary>
		/// Method for use of derived classes
		/// </summary>
		protected abstract Entity GetReferencedObject();

		/// <summary>
		/// Indicates whether the custom rule interest's reference is unresolved. 
		/// The reference is unresolved if it references an object that hasn't been loaded yet.
		/// </summary>
		public abstract bool IsReferenceUnresolved
		{
			get;
		}

		/// <summary>
		/// Protected Constructor for use by the rules library
		/// </summary>
		protected BaseRuleInterest()
		{
		}
	}
}
