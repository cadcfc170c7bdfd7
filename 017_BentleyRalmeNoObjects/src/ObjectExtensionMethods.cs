namespace Bentley.RalmeNo.Objects
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.CompilerServices;

    using Bentley.RalmeNo.Objects.Engine;

    /// <summary>
    /// Object extension method class
    /// </summary>
    public static class ObjectExtensionMethods
    {
        #region Privates

        /// <summary>
        /// A ConditionalWeakTable keeps each object's data alive only as long as the object itself,
        /// so tracked objects are not kept alive by this table.
        /// </summary>
        private static ConditionalWeakTable<Object, Object> extendedData = new ConditionalWeakTable<object, object>();
        // The name of the data used to store the ObjectSpace associated with an object.
        private const string ObjectSpacePropertyName = "ObjectSpace";

        /// <summary>
        /// Create a Dictionary
        /// </summary>
        /// <param name="o"></param>
        /// <returns>returns Dictionary</returns>
        private static IDictionary<string, Object> CreateDictionary(Object o)
        {
            return new Dictionary<string, Object>();
        }

        /// <summary>
        /// Set the Value
        /// </summary>
        /// <param name="o">Any object</param>
        /// <param name="name">Any name</param>
        /// <param name="value">Set the Value</param>
        private static void SetExtendedDataValue(this Object o, string name, Object value)
        {
            if (String.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentException("Invalid name");
            }

            // Names are trimmed before use, so " ObjectSpace" and "ObjectSpace" address the same
            // entry.
            name = name.Trim();

            // The first access for an object creates its dictionary, even when only reading.
            IDictionary<string, object> dictionary = (IDictionary<string, object>)extendedData.GetValue(o, CreateDictionary);

            // If a value and a name was passed in add it to the dictionary, otherwise
            // remove the name from the dictionary (if it exists - no problem if it
            // doesn't, we just don't throw).
            if (value != null)
            {
                // Passing null removes the entry instead of storing null. Removing a name that is
                // absent does not throw.
                dictionary[name] = value;
            }
            else
            {
                dictionary.Remove(name);
            }
        }

        /// <summary>
        /// Get Extended Data
        /// </summary>
        /// <typeparam name="T">Type of the object</typeparam>
        /// <param name="o">Any object</param>
        /// <param name="name">string name</param>
        /// <returns>returns an dictionary object</returns>
        private static T GetExtendedDataValue<T>(this Object o, string name)
        {
            if (String.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentException("Invalid name");
            }

            name = name.Trim();
            
            IDictionary<string, object> dictionary = (IDictionary<string, object>)extendedData.GetValue(o, CreateDictionary);
            // A missing name gives default(T). A stored value of another type throws
            // InvalidCastException.
            return dictionary.ContainsKey(name) ? (T)dictionary[name] : default(T);
        }        

        #endregion        

        #region Model Object Extensions

        /// <summary>
        /// Set Object Space
        /// </summary>
        /// <param name="o">Any Object</param>
        /// <param name="os">Object Space</param>
        internal static void SetObjectSpace(this Object o, ObjectSpace os)
        {
            // Inseting object space as an extended data into Object
            o.SetExtendedDataValue(ObjectSpacePropertyName, os);
        }

        /// <summary>
        /// Returns the ObjectSpace in which the object was tracked. Returns null if not
        /// tracked in any ObjectSpace.
        /// </summary>
        /// <param name="o">Any Object</param>
        /// <returns>returns Object Space</returns>
        internal static ObjectSpace GetObjectSpace(this Object o)
        {
            // Retrieving Object space from Extended data of Object(o)
            return o.GetExtendedDataValue<ObjectSpace>(ObjectSpacePropertyName);
        }

        /// <summary>
        /// Create Callback
        /// </summary>
        /// <typeparam name="T">Type of the Object</typeparam>
        /// <returns>returns T type</returns>
        public delegate T CreateCallback<T>();

        /// <summary>
        /// CreateInSameObjectSpace method creates a Object which is created in the same Object space as the provided ModelObject(o) is.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="o">ModelObject</param>
        /// <param name="c">Delegate which create new object</param>
        /// <returns>return a new created Object</returns>
        public static T CreateInSameObjectSpace<T>(Object o , CreateCallback<T> c)
        {
            T newlyCreatedObject = c();
            // If o is tracked in no object space, the new object is returned untracked.
            ObjectSpace objectSpace = o.GetObjectSpace();
            if(objectSpace != null)
            {
                // The new object is tracked in o's space so it follows the same persistence
                // lifecycle.
                objectSpace.CheckAndStartTracking(newlyCreatedObject);
            }

            return newlyCreatedObject;
        }

        #endregion        
    }
}
