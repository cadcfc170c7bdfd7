using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECObjects;
using Bentley.ECObjects.Business;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Metadata;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using Bentley.ECObjects.XML;
using Bentley.Logging.Context;
using Bentley.GeometryNET;
using Bentley.Exceptions;
using Bentley.RalmeNo.Objects.Data;
using Bentley.ECObjects.Database;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Model Relationship Information Instance class stores the data related to an instance of the relationship class.
    /// </summary>
    public class ModelRelationshipInfoInstance : IComparable
        {
        private const string DELIMIT_BLOCK = "::MRI::";
        private const string DELIMIT_VALUE = "::VAL::";
        private IECRelationshipClass m_ecClass;
        private Dictionary<string, object> m_properties;
        private BaseModelRelationshipInfoECClass m_infoClass;
        private IECInstance m_instance;
        private string m_serializedString;
        private ModelRelationshipInfo m_parent;

        internal void SetParent (ModelRelationshipInfo parent)
            {
            this.m_parent = parent;
            }

        private void SetDirty ()
            {
            if (this.m_parent != null)
                this.m_parent.SetDirty();
            }
        internal static SchemaList Schema
            {
            get
                {
                return SchemaList.GetInstance();
                }
            }

        private ModelRelationshipInfoInstance ()
            {
            m_properties = new Dictionary<string, object>();
            }

        internal ModelRelationshipInfoInstance (ModelRelationshipInfo parent)
            : this()
            {
            this.m_parent = parent;
            }

        internal ModelRelationshipInfoInstance (string serializedData, IECRelationshipClass ecClass, ModelRelationshipInfo parent)
            : this (parent)
            {
            m_serializedString = serializedData;
            m_ecClass = ecClass;
            }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="t">The CLR relationship class.</param>
        public ModelRelationshipInfoInstance (IModelRelationshipInfoHolder t)
            : this()
            {
            m_infoClass = Schema.GetClassOld (t.GetType().Name) as BaseModelRelationshipInfoECClass;
            }

        internal ModelRelationshipInfoInstance Copy (ModelRelationshipInfo parent)
            {
            Deserialize();

            ModelRelationshipInfoInstance destInstance = new ModelRelationshipInfoInstance (parent);
            foreach (var pair in m_properties)
                destInstance.m_properties.Add (pair.Key, pair.Value);
            destInstance.m_infoClass = this.m_infoClass;
            destInstance.m_serializedString = this.m_serializedString;
            destInstance.m_instance = this.m_instance;
            return destInstance;
            }

        private bool AddPropertyInternal (string name, object value)
            {
            bool dataAdded = false;
            Deserialize();

            if (!m_properties.ContainsKey (name))
                {
                m_properties.Add (name, value);
                dataAdded = true;
                }
            else
                {
                var oldValue = m_properties[name];

                if ((oldValue == null) || (!oldValue.Equals (value)))
                    {
                    m_properties[name] = value;
                    dataAdded = true;
                    }
                }
            if (dataAdded)
                SetDirty();
            return dataAdded;
            }

        /// <summary>
        /// Adds an integer indexed with the given name.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, int value)
            {
            return AddPropertyInternal (name, value);
            }

        /// <summary>
        /// Adds a double indexed with the given name.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, double value)
            {
            return AddPropertyInternal (name, value);
            }

        /// <summary>
        /// Adds a long indexed with the given name.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, long value)
            {
            return AddPropertyInternal (name, value);
            }

        /// <summary>
        /// Adds a string indexed with the given name.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, string value)
            {
            return AddPropertyInternal (name, value);
            }

        /// <summary>
        /// Adds a bool indexed with the given name.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, bool value)
            {
            return AddPropertyInternal (name, value);
            }


        /// <summary>
        /// Removes a property based on the given property name.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        public void RemoveProperty (string name)
            {
            Deserialize();
            m_properties.Remove (name);
            SetDirty();
            }

        /// <summary>
        /// Gets a property based on the given property name.
        /// </summary>
        /// <returns>Value, null if no key with the specified name was found.</returns>
        /// <param name="name">Name - a unique property name</param>
        public object GetProperty (string name)
            {
            Deserialize();

            if (m_properties.ContainsKey (name))
                return m_properties[name];

            return null;
            }

        private IECInstance Deserialize ()
            {
            if (m_serializedString == null)
                return m_instance;

            IECInstance instance = null;
            if (m_serializedString.StartsWith ("<"))
                {
                ECInstanceXmlStringReader reader = new ECInstanceXmlStringReader (m_serializedString);
                instance = reader.Deserialize();
                foreach (IECPropertyValue valuePair in instance)
                    {
                    var name = valuePair.Property.Name;
                    if (m_properties.ContainsKey (name))
                        m_properties[name] = valuePair.NativeValue;
                    else
                        m_properties.Add (name, valuePair.NativeValue);
                    }

                m_infoClass = instance.ClassDefinition as BaseModelRelationshipInfoECClass;
                }
            else
                {
                var items = m_serializedString.Split (new string[] { DELIMIT_VALUE, DELIMIT_BLOCK }, StringSplitOptions.RemoveEmptyEntries);

                Dictionary<string,string> nameMap = null;
                Schema.GetClassOld (m_ecClass).ExtendedData.TryGetValueAs<Dictionary<string,string>> (ModelRelationshipInfo.NameMapKey, out nameMap);
                m_infoClass = Schema.GetClassOld (m_ecClass) as BaseModelRelationshipInfoECClass;

                for (int i = 0; i < items.Length; i += 2)
                    {
                    var oldName = items[i];
                    var name = oldName;
                    if (nameMap != null)
                        name = nameMap[oldName];
                    var value = items[i + 1];
                    MemoryStream ms = new MemoryStream (Convert.FromBase64String (value));
                    BinaryFormatter bf = new BinaryFormatter();
                    bf.Binder = new CifTypeMapper();
                    object propertyValue = null;
                    try
                        {
                        propertyValue = bf.Deserialize (ms);
                        }
                    catch (Exception)
                        {
                        string objectStr = System.Text.Encoding.UTF8.GetString (Convert.FromBase64String (value));
                        }
                    if (m_properties.ContainsKey (name))
                        m_properties[name] = propertyValue;
                    else
                        m_properties.Add (name, propertyValue);
                    }
                }

            m_serializedString = null;
            m_instance = instance;
            return m_instance;
            }

        /// <summary>
        /// Serializes an instance into a string.
        /// </summary>
        /// <param name="ecClass">The EC relationship class.</param>
        /// <returns>The serialized string of the ECInstance.</returns>
        public string Serialize (IECRelationshipClass ecClass)
            {
            Deserialize();

            IECClass preferredSchema = null;
            if (ecClass != null)
                preferredSchema = Schema.GetClassOld (ecClass);
            if (preferredSchema == null)
                preferredSchema = m_infoClass;
            IECInstance instance = preferredSchema.CreateInstance();
            instance.InstanceId = "Prop";
            foreach (var pair in m_properties)
                {
                IECValue ecVal = instance[pair.Key];
                ecVal.NativeValue = pair.Value;
                }

            // Serialize the ecinstance
            ECInstanceXmlStringWriter writer = new ECInstanceXmlStringWriter();
            return writer.Serialize (instance);
            }

        /// <summary>
        /// Gets the object of the relationship class instance class.
        /// </summary>
        /// <typeparam name="T">The CLR relationship class.</typeparam>
        /// <returns>The relationship class instance.</returns>
        public T GetCLRObject<T> () where T : class, IModelRelationshipInfoHolder
            {
            Deserialize();

            return m_infoClass.CreateNewCLRObject (this) as T;
            }

        internal IECInstance GetECInstance ()
            {
            return Deserialize();
            }

        #region IComparable Members

        /// <summary>
        /// Compares the current instance with another object of the same type and returns an integer that indicates whether the current instance precedes, follows, or occurs in the same position in the sort order as the other object.
        /// </summary>
        /// <param name="obj">An object to compare with this instance.</param>
        /// <returns>A value that indicates the relative order of the objects being compared. The return value has the following meanings: Value Meaning Less than zero This instance precedes obj in the sort order.  Zero This instance occurs in the same position in the sort order as obj. Greater than zero This instance follows obj in the sort order.</returns>
        public int CompareTo(object obj)
            {
            var theirInfo = obj as ModelRelationshipInfoInstance;
            if (theirInfo == null)
                return 1;

            this.Deserialize();
            theirInfo.Deserialize();

            if (this.m_properties.Count != theirInfo.m_properties.Count)
                return 1;
            if (this.m_properties.Count > 0)
                {
                foreach (var key in theirInfo.m_properties.Keys)
                    {
                    var value = this.GetProperty(key);
                    if (value == null)
                        return 1;

                    if (!value.Equals (theirInfo.GetProperty(key)))
                        return 1;
                    }
                }
            return 0;
            }
        #endregion

        /// <summary>
        /// Add a class to schema list
        /// </summary>
        /// <typeparam name="T">The CLR relationship class.</typeparam>
        /// <param name="schema">EC schema object to add</param>
        /// <param name="factoryMethod">Factory method to return an instance</param>
        /// <returns>The class handle.</returns>
        public static ModelRelationshipInfoClassHandle AddClass<T> (IECSchema schema, Func<T> factoryMethod = null) where T : class, IModelRelationshipInfoHolder
            {
            return SchemaList.GetInstance().AddClass (schema, factoryMethod);
            }

        private class CifTypeMapper : SerializationBinder
            {
            public override Type BindToType (string assemblyName, string typeName)
                {
                if (assemblyName.StartsWith ("Bentley.Civil"))
                    {
                    if (assemblyName.StartsWith ("Bentley.Civil.DTM.3.0"))
                        {
                        assemblyName = assemblyName.Replace ("Bentley.Civil.DTM.3.0", "Bentley.TerrainModelNET");
                        typeName = typeName.Replace ("Bentley.Civil.DTM", "Bentley.TerrainModelNET");
                        }
                    else
                        {
                        assemblyName = assemblyName.Replace ("Bentley.Civil", "Bentley.RalmeNo");
                        assemblyName = assemblyName.Replace ("3.0", "4.0");
                        typeName = typeName.Replace ("Bentley.Civil", "Bentley.RalmeNo");
                        }
                    }
                Type type = Type.GetType (string.Format ("{0}, {1}", typeName, assemblyName));
                if (type == null || !IsPermittedType (type))
                    throw new SerializationException (string.Format ("Type '{0}, {1}' is not permitted in relationship data.", typeName, assemblyName));
                return type;
                }

            private static bool IsPermittedType (Type type)
                {
                while (type.IsArray)
                    type = type.GetElementType ();
                if (type.IsPrimitive || type == typeof (string) || type == typeof (decimal) || type == typeof (DateTime))
                    return true;
                string assembly = type.Assembly.GetName ().Name;
                return assembly != null && assembly.StartsWith ("Bentley.", StringComparison.Ordinal);
                }
            }
        }


    /// <summary>
    /// Model Relationship Information class stores the data related to the relationship class.
    /// </summary>
    public class ModelRelationshipInfo : IComparable
        {
        private List <ModelRelationshipInfoInstance> m_infos;

        private IECRelationshipClass m_ecClass;
        private ObjectBucket m_owner;

        /// <summary>
        /// Key under which a class keeps the map from legacy property names to current property names.
        /// </summary>
        public static readonly string NameMapKey = "ModelRelationshipInfo.NameMapKey";

        internal void SetOwner (ObjectBucket owner)
            {
            this.m_owner = owner;
            }

        internal void SetDirty ()
            {
            if (this.m_owner != null)
                this.m_owner.IsDataModified = true;
            }

        /// <summary>
        /// Gets the index of a relationship class instance in the relationship class.
        /// </summary>
        /// <param name="holder">The CLR Relationship class that holds the associated object and the owner object. </param>
        /// <returns>The index of the matching instance, -1 if none matches.</returns>
        public int IndexOf (IModelRelationshipInfoHolder holder)
            {
            for (int i = 0; i < m_infos.Count; i++)
                {
                if (m_infos[i].CompareTo (holder.Info) == 0)
                    return i;
                }
            return -1;
            }

        internal void Add (ModelRelationshipInfoInstance info)
            {
            info.SetParent (this);
            m_infos.Add (info);
            }

        internal int Count { get { return m_infos.Count; } }

        internal bool RemoveAt (int index)
            {
            m_infos.RemoveAt (index);
            return m_infos.Count == 0;
            }

        internal ModelRelationshipInfoInstance GetAt (int index)
            {
            return m_infos[index];
            }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="serializedData">serializedData</param>
        /// <param name="ecClass">The EC Relationship Class.</param>
        internal ModelRelationshipInfo (string serializedData, IECRelationshipClass ecClass)
            {
            m_ecClass = ecClass;
            m_infos = new List<ModelRelationshipInfoInstance>();
            Deserialize (serializedData);
            }

        /// <summary>
        /// Constructor
        /// </summary>
        public ModelRelationshipInfo()
            : this (true)
            {
            }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="createInstance">True if instance has to be created, false otherwise.</param>
        internal ModelRelationshipInfo (bool createInstance)
            {
            m_infos = new List<ModelRelationshipInfoInstance>();
            if (createInstance)
                m_infos.Add (new ModelRelationshipInfoInstance (this));
            }

        private void Deserialize (string serializedString)
            {
            if (serializedString == null)
                {
                return;
                }

            // the serialized string has to be of the format <ECInstance><Prop><Prop><Prop>....</ECInstance>
            if (serializedString.StartsWith ("<ECInstance>"))
                {
                // The xmlreader class has problems with the string that has the characters '<', '>' '&' '\\' etc.
                // Hence first check if the message has these characters, and clean the messages.
                // We assume that the name property may have these characters and it is is the first element to be parsed among the properties in sequence.

                XmlReaderSettings settings = new XmlReaderSettings();
                settings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment;

                bool invalidCharsFound = false;

                using (XmlReader reader = XmlReader.Create (new StringReader (serializedString), settings))
                    {
					// avoid Parsing the element
					reader.ReadToFollowing("ECInstance");

                    // look for the right element in the message
                    do
                        {
                        try
                            {
                            reader.ReadInnerXml();
                            }
                        catch
                            {
                            invalidCharsFound = true;
                            break;
                            }
                        }
                    while (reader.EOF == false);
                    }

                if (invalidCharsFound)
                    {
                    // Create a list of property names that may have invalid characters
                    List<string> listOfCharSensitiveProperties = new List<string>();
                    listOfCharSensitiveProperties.Add ("Name");

                    foreach (var propertyName in listOfCharSensitiveProperties)
                        {
                        string propBeginTag = "<" + propertyName + ">";
                        string propEndTag = "</" + propertyName + ">";

                        if (serializedString.Contains (propBeginTag) && serializedString.Contains (propEndTag))
                            {
                            int tagLength = serializedString.IndexOf (propEndTag) - serializedString.IndexOf (propBeginTag) - propBeginTag.Length;
                            string propValue = serializedString.Substring (serializedString.IndexOf (propBeginTag) + propBeginTag.Length, tagLength);
                            if (propValue.Length > 0)
                                {
                                string propertyStr = null;

                                using (var stm = new MemoryStream())
                                    {
                                    var ser = new XmlSerializer (typeof (string));
                                    ser.Serialize (stm, propValue);
                                    stm.Position = 0;
                                    using (var txtReader = new StreamReader (stm))
                                        propertyStr = txtReader.ReadToEnd();
                                    string beginTag = "<string>";
                                    string endTag = "</string>";
                                    propertyStr = propertyStr.Substring (propertyStr.IndexOf (beginTag) + beginTag.Length, propertyStr.IndexOf (endTag) - propertyStr.IndexOf (beginTag) - beginTag.Length);
                                    }
                                propertyStr = propBeginTag + propertyStr + propEndTag;

                                // Replace the above element with the serializable property
                                serializedString = serializedString.Replace (propBeginTag + propValue + propEndTag, propertyStr);
                                }
                            }
                        }
                    }

                // The serialized string should now be fixed with regards to the invalid characters
                // Identify the message items inside the ECInstance
                HashSet<string> messageSet = new HashSet<string>();

                using (XmlReader reader = XmlReader.Create (new StringReader (serializedString), settings))
                    {
					// avoid Parsing the element
					reader.ReadToFollowing("ECInstance");

                    do
                        {
                        string message = null;
                        try
                            {
                            message = reader.ReadInnerXml();
                            }
                        catch
                            {
                            message = null;
                            }

                        if (string.IsNullOrEmpty (message) == false && messageSet.Contains (message) == false)
                            {
                            // This message would have one message id
                            messageSet.Add (message);
                            m_infos.Add (new ModelRelationshipInfoInstance (message, m_ecClass, this));
                            }
                        }
                    while (reader.EOF == false);
                    } // End of - parsing the messages properly
                }
            else
                {
                // All other formats are assumed to be legacy data.
                m_infos.Add (new ModelRelationshipInfoInstance (serializedString, m_ecClass, this));
                }
            }

        /// <summary>
        /// Adds an integer indexed with the given name. Adds the information to the first element in the list, if the list size is greater than 1.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, int value)
            {
            return m_infos[0].AddProperty (name, value);
            }

        /// <summary>
        /// Adds a double indexed with the given name. Adds the information to the first element in the list, if the list size is greater than 1.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, double value)
            {
            return m_infos[0].AddProperty (name, value);
            }

        /// <summary>
        /// Adds a long indexed with the given name. Adds the information to the first element in the list, if the list size is greater than 1.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, long value)
            {
            return m_infos[0].AddProperty (name, value);
            }

        /// <summary>
        /// Adds a string indexed with the given name. Adds the information to the first element in the list, if the list size is greater than 1.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, string value)
            {
            return m_infos[0].AddProperty (name, value);
            }

        /// <summary>
        /// Adds an boolean indexed with the given name. Adds the information to the first element in the list, if the list size is greater than 1.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        /// <param name="value">Value</param>
        /// <returns>True if the value with the specified name was successfully added, false otherwise.</returns>
        public bool AddProperty (string name, bool value)
            {
            return m_infos[0].AddProperty (name, value);
            }


        /// <summary>
        /// Copies the relationship class.
        /// </summary>
        /// <returns>The copied relationship class.</returns>
        public ModelRelationshipInfo Copy ()
            {
            ModelRelationshipInfo copyMRI = new ModelRelationshipInfo (false);
            foreach (var info in this.m_infos)
                {
                copyMRI.m_infos.Add (info.Copy (copyMRI));
                }
            return copyMRI;
            }

        /// <summary>
        /// Returns the freeform object that's attached to the property with the given name. This method returns the first element in the list.
        /// </summary>
        /// <typeparam name="T">Type to convert to</typeparam>
        /// <returns>Value;</returns>
        public T GetCLRObject<T> () where T : class, IModelRelationshipInfoHolder
            {
            // assuming the first element is the one we're interested in.
            return m_infos[0].GetCLRObject<T>();
            }

        internal IECInstance GetECInstance ()
            {
            // assuming the first element is the one we're interested in.
            return m_infos[0].GetECInstance();
            }

        /// <summary>
        /// Returns enumerable for all the elements in the list.
        /// </summary>
        /// <typeparam name="T">Type to convert to</typeparam>
        /// <returns>T IEnumerable.</returns>
        public IEnumerable<T> GetAllCLRObjects<T> () where T : class, IModelRelationshipInfoHolder
            {
            for (int i = 0; i < this.m_infos.Count; i++)
                {
                var clrObject = m_infos[i].GetCLRObject<T>();
                if (clrObject != null)
                    yield return clrObject;
                }
            }

        /// <summary>
        /// Removes a property based on the given property name. This method removes it from the first element in the list.
        /// </summary>
        /// <param name="name">Name - a unique property name</param>
        public void RemoveProperty (string name)
            {
            m_infos[0].RemoveProperty (name);
            }

        /// <summary>
        /// Gets a property based on the given property name. This method reads the first element in the list.
        /// </summary>
        /// <returns>Value, null if no key with the specified name was found.</returns>
        /// <param name="name">Name - a unique property name</param>
        public object GetProperty (string name)
            {
            return m_infos[0].GetProperty (name);
            }

        /// <summary>
        /// Serializes the instance into a string.
        /// </summary>
        /// <param name="ecClass">The EC Relationship class.</param>
        /// <returns>The serialized string.</returns>
        public string Serialize (IECRelationshipClass ecClass)
            {
            string serialized = "";
            foreach (ModelRelationshipInfoInstance info in this.m_infos)
                {
                String messageString = info.Serialize(ecClass);

                messageString = "<ECInstance>" + messageString + "</ECInstance>";

                serialized = serialized + messageString;
                }

            return serialized;
            }

        /// <summary>
        /// Adds the relationship class to the schema list.
        /// </summary>
        /// <param name="relClass">The IEC Relationship class.</param>
        /// <returns>The CLR relationship class handler.</returns>
        public static ModelRelationshipInfoClassHandle AddClass (IECRelationshipClass relClass)
            {
            return SchemaList.GetInstance().AddClass (null, relClass);
            }

        /// <summary>
        /// Adds the class of the relationship class to the schema list.
        /// </summary>
        /// <param name="nameModifier">nameModifier</param>
        /// <param name="relClass">The IEC relationship class.</param>
        public static ModelRelationshipInfoClassHandle AddClass (string nameModifier, IECRelationshipClass relClass)
            {
            return SchemaList.GetInstance().AddClass (nameModifier, relClass);
            }

        #region IComparable Members

        /// <summary>
        /// Compares the current instance with another object of the same type and returns an integer that indicates whether the current instance precedes, follows, or occurs in the same position in the sort order as the other object.
        /// </summary>
        /// <param name="obj">An object to compare with this instance.</param>
        /// <returns>A value that indicates the relative order of the objects being compared. The return value has the following meanings: Value Meaning Less than zero This instance precedes obj in the sort order.  Zero This instance occurs in the same position in the sort order as obj. Greater than zero This instance follows obj in the sort order.</returns>
        public int CompareTo (object obj)
            {
            var theirInfo = obj as ModelRelationshipInfo;
            if (theirInfo == null)
                return 1;

            if (this.m_infos.Count != theirInfo.m_infos.Count)
                return 1;

            for (int i = 0; i < m_infos.Count; i++)
                if (this.m_infos[i].CompareTo (theirInfo.m_infos[i]) != 0)
                    return 1;

            return 0;
            }
        #endregion
        }
    }
