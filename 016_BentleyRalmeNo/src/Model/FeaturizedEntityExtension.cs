using System.Collections.Generic;
using Bentley.RalmeNo.DomainModel;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// This abstract class defines the properties of a generic extension ECClass.
    /// It to decorate any FeaturizedEntity with the extension instance
    /// </summary>
    /// 
    public abstract class FeaturizedEntityExtension
    {
        private FeaturizedEntity m_entity;
        private string m_libraryName;
        private string m_className;

        private IECInstance m_instance;

        /// <summary>
        /// Helper to set the properties once the class is successfully created or retrieved
        /// </summary>
        /// <param name="ent"></param>
        /// <param name="libraryName"></param>
        /// <param name="className"></param>
        internal void Set(FeaturizedEntity ent, string libraryName, string className)
        {
            m_entity = ent;
            m_libraryName = libraryName;
            m_className = className;

            // This is just writing the instance, so creates a new instance if it doesn't exist
            m_instance = ent.AddECXAttribute(libraryName, className); 
        }

        /// <summary>
        /// Directly set the string value
        /// Use for ECValues typed as string
        /// </summary>
        /// <param name="accessString"></param>
        /// <param name="value"></param>
        protected void SetStringProperty(string accessString, string value)
        {
            if (m_instance != null)
            {
                m_instance.SetString(accessString, value);
            }
        }

        /// <summary>
        /// Directly get the string value
        /// Use for fetching string typed EC Values
        /// </summary>
        /// <param name="accessString"></param>
        /// <returns> If the EC instance is not found, returns empty string</returns>
        protected string GetStringProperty(string accessString)
        {
            if (m_instance != null)
            {
                return m_instance.GetString(accessString);
            }
            return string.Empty;
        }

        /// <summary>
        /// Directly set the boolean value
        /// Use for ECValues typed as bool
        /// </summary>
        /// <param name="accessString"></param>
        /// <param name="value"></param>
        protected void SetBooleanProperty(string accessString, bool value)
        {
            if (m_instance != null)
            {
                m_instance.SetBoolean(accessString, value);
            }
        }

        /// <summary>
        /// Directly get the boolean value
        /// Use for EC Values typed as bool.
        /// </summary>
        /// <param name="accessString"></param>
        /// <returns> If the EC instance cannot be found, returns false</returns>
        protected bool GetBooleanProperty(string accessString)
        {
            if (m_instance != null)
            {
                // Returns false when the stored boolean is null.
                return m_instance.GetBoolean(accessString) ?? false;
            }
            return false;
        }

        // Note: There does not seems to be any way to create arrays of other 
        // primitive types, so doing only string arrays for now
        /// <summary>
        /// Set the array of string values
        /// </summary>
        /// <param name="accessString"></param>
        /// <param name="values"> Old values are discarded</param>
        protected void SetStringArray(string accessString, List<string> values)
        {
            // A null list leaves the existing array untouched; an empty list clears it.
            if (m_instance != null && values != null)
            {
                IECArrayValue arr = m_instance.GetOrCreateArray(accessString);

                arr.Clear();
                foreach (string str in values)
                {
                    // Add the string value to the array
                    IECPropertyValue arrayValue = arr.Add();
                    arrayValue.StringValue = str;
                }
            }
        }

        /// <summary>
        /// Get the array of string values
        /// </summary>
        /// <param name="accessString"></param>
        /// <returns> If the EC instance is not found, returns null; if the array is null, returns an empty list</returns>
        protected List<string> GetStringArray(string accessString)
        {
            if (m_instance != null)
            {
                IECArrayValue arr = m_instance.GetArray(accessString);

                List<string> retStrings = new List<string>();
                if (arr != null)
                {
                    foreach (IECPropertyValue value in arr)
                    {
                        retStrings.Add(value.StringValue);
                    }
                }
                return retStrings;
            }
            // Null means no instance is held; an empty list means the instance exists but has no
            // array.
            return null;
        }
    }

    /// <summary>
    /// This class provides extension methods to FeaturizedEntity.
    /// These methods can be used to decorate an entity with the extension classes by classname
    /// </summary>
    public static class EntityECXAttributeExtension
    {
        /// <summary>
        /// This method is used to decorate the entity with a particular extension class instance.
        /// The extension class must be a subclass of FeaturizedEntityExtension
        /// </summary>
        /// <typeparam name="T"> Any subclass of FeaturizedEntityExtension</typeparam>
        /// <param name="entity"></param>
        /// <param name="libraryName"> EC Schema name corresponding to extension class</param>
        /// <param name="className"> EC Class name corresponding to extension instance</param>
        /// <returns> Returns an instance of T with a corresponding ECInstance </returns>
        public static T GetItemTypeExtension<T>(this FeaturizedEntity entity, string libraryName, string className) where T : FeaturizedEntityExtension, new()
        {
            // This is just decorator, doesn't matter if the ECInstance exists or not, it will create if not
            T propInstance = new T(); 
            propInstance.Set(entity, libraryName, className);
            return propInstance;
        }
    }
}
