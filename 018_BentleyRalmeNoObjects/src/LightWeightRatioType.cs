using System;
using System.Collections.Generic;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.ECXml;
using Bentley.ECObjects.XmlSerialization;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Representing a LightWeightRatioType of type EC:IECType.
    /// This object provides all properties and methods that are typical of a regular ECType.
    /// </summary>
    public class LightWeightRatioType : Bentley.ECObjects.Schema.IECClass, IEnumerable<Bentley.ECObjects.Schema.IECProperty>, System.Collections.IEnumerable, Bentley.ECObjects.Schema.IECSetName, Bentley.ECObjects.IECNamed, Bentley.ECObjects.IECDescribed, Bentley.ECObjects.IECInvariantDisplayStrings, Bentley.ECObjects.IECDump, Bentley.ECObjects.Schema.IECStructType, Bentley.ECObjects.Schema.IECType, Bentley.ECObjects.Schema.IExtensibleMetadata, Bentley.ECObjects.Schema.IECCustomAttributeContainer, Bentley.Collections.IExtendable, Bentley.ECObjects.Lightweight.IECLightweightType
    {
        private Bentley.ECObjects.Lightweight.LightweightClass m_realClass;
        private ValueDelegate m_valueDelegate;
        private SetDelegate m_setDelegate;
        private Bentley.ECObjects.Lightweight.IsNullDelegate m_isNullDelegate;
        private Bentley.ECObjects.Lightweight.ReadOnlyDelegate m_instanceReadOnlyDelegate;

        /// <summary>
        /// Binary layout: an Int32 type code, then either one Double for a decimal ratio or two
        /// Int32 values, numerator then denominator. A decimal ratio takes 12 bytes and a fraction
        /// takes 12 bytes as well.
        /// </summary>
        private static byte[] RatioToByteArrayValue(Ratio handle)
        {
            System.IO.MemoryStream stream = new System.IO.MemoryStream();
            System.IO.BinaryWriter writer = new System.IO.BinaryWriter(stream);

            // The type code is written first so the reader can choose which payload follows;
            // ByteArrayValueToRatio depends on this order.
            writer.Write((int)handle.RatioType);
            if (handle.RatioType == RatioType.Decimal)
            {
                writer.Write(handle.DecimalRatio);
            }
            else
            {
                writer.Write(handle.Numerator);
                writer.Write(handle.Denominator);
            }
            writer.Flush();
            return stream.ToArray();
        }

        /// <summary>
        /// Reads the layout written by RatioToByteArrayValue. A short or empty array makes
        /// BinaryReader throw at end of stream.
        /// </summary>
        private static Ratio ByteArrayValueToRatio(byte[] value)
        {
            System.IO.BinaryReader reader = new System.IO.BinaryReader(new System.IO.MemoryStream(value));
            Ratio retVal;
            // A type code of 0 is read as a decimal payload and any other code as numerator and
            // denominator. This matches the writer only while RatioType.Decimal has the underlying
            // value 0.
            if(reader.ReadInt32() == 0)
            {
                retVal = new Ratio(reader.ReadDouble());
            }
            else
            {
                // The numerator is read before the denominator, the same order the writer uses.
                int numeratorValue = reader.ReadInt32();
                int denominatorValue = reader.ReadInt32();
                retVal = new Ratio(numeratorValue, denominatorValue);
            }

            return retVal;
        }

        private static string RatioToString(Ratio handle)
        {
            // Ratio.Empty is written as an empty string so that RatioFromString reads it back as
            // Ratio.Empty without parsing.
            if (handle.Equals(Ratio.Empty))
            {
                return String.Empty;
            }
            else if (handle.RatioType == RatioType.Decimal)
            {
                // Decimal form is "<type name>,<value>". The value uses the invariant culture, so
                // its decimal separator never adds an extra comma field.
                return System.Enum.GetName(typeof(RatioType), handle.RatioType) + "," + handle.DecimalRatio.ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
            else
            {
                // Fraction form is "<type name>,<numerator>//<denominator>", the layout
                // RatioFromString splits on; changing either separator breaks reading text written
                // earlier.
                return System.Enum.GetName(typeof(RatioType), handle.RatioType) + "," + handle.Numerator.ToString() + "//" + handle.Denominator.ToString();
            }
        }

        private static Ratio RatioFromString(string value)
        {
            if (!String.IsNullOrEmpty(value))
            {
                string[] subStrings = value.Split(",".ToCharArray());
                // The first comma-separated field must be a RatioType member name; Enum.Parse
                // throws on anything else, so a malformed prefix raises instead of falling back to
                // Ratio.Empty.
                RatioType ratioType = (RatioType)Enum.Parse(typeof(RatioType), subStrings[0]);
                if (ratioType == RatioType.Decimal)
                {
                    double result = 0;
                    // A decimal part that does not parse falls through to Ratio.Empty rather than
                    // throwing. Parsing uses the invariant culture, the same culture ToString uses
                    // when writing the text.
                    if (Double.TryParse(subStrings[1], System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out result))
                    {
                        return new Ratio(result);
                    }
                }
                else
                {
                    // The numerator and denominator are joined by a double slash, matching
                    // RatioToString, so "Fraction,3//4" gives parts "3" and "4". A missing second
                    // comma field or a missing "//" part makes the index throw rather than return
                    // Ratio.Empty.
                    string[] ratioNumerators = subStrings[1].Split(new string[] { "//" }, StringSplitOptions.None);
                    int numerator;
                    int denominator;
                    // Both halves must parse as int; if either fails, control falls through to
                    // return Ratio.Empty instead of throwing.
                    if (int.TryParse(ratioNumerators[0], out numerator) && int.TryParse(ratioNumerators[1], out denominator))
                    {
                        return new Ratio(numerator, denominator);
                    }
                }
            }
            // Null or empty input, and any part that fails to parse, yields Ratio.Empty, which
            // RatioToString writes back as an empty string.
            return Ratio.Empty;
        }

        /// <summary>
        /// Constructs an LightWeightRatioType.
        /// </summary>
        /// <param name="getDelegate">Delegate callback which returns a value</param>
        /// <param name="setDelegate">Delegate callback which sets a value</param>
        public LightWeightRatioType(ValueDelegate getDelegate, SetDelegate setDelegate)
        {
            m_valueDelegate = getDelegate;
            m_setDelegate = setDelegate;
        }
    
        #region IECClass Members

        /// <summary>
        /// Gets the real class for this lightweight class.
        /// </summary>
        public Bentley.ECObjects.Lightweight.LightweightClass RealClass
        {
            get
            {
                // The real class is looked up lazily by the Ratio type name and cached. If the
                // schema has no lightweight class of that name, the cast yields null and every
                // member that delegates to RealClass throws.
                if (null == m_realClass)
                {
                    m_realClass = EntrySchema.Schema.GetClass(typeof(Ratio).Name) as Bentley.ECObjects.Lightweight.LightweightClass;
                }
                return m_realClass;
            }
        }

        public Bentley.ECObjects.Lightweight.IsNullDelegate IsNullDelegate
        {
            get 
            {
                return m_isNullDelegate;
            }
            set
            {
                m_isNullDelegate = value;
            }
        }

        /// <summary>
        /// Creates a lightweight value that provides access to the primitive type property of the object at the specified index.
        /// </summary>
        /// <param name="property">Property.</param>
        /// <param name="container">Container of this value.</param>
        /// <returns>IECPropertyValue.</returns>
        public Bentley.ECObjects.Instance.IECPropertyValue CreateValue(Bentley.ECObjects.Schema.IECProperty property, Bentley.ECObjects.Instance.IECValueContainer container)
        {
            // Only lightweight containers are supported; any other container kind throws.
            Bentley.ECObjects.Lightweight.IECLightweightContainer lightweightContainer = container as Bentley.ECObjects.Lightweight.IECLightweightContainer;
            if (null != lightweightContainer)
            {
                // An array index of -1 marks the value as a plain property rather than an array
                // member.
                return new LightweightBinaryFormattableValue(lightweightContainer, ((Bentley.ECObjects.Lightweight.LightweightProperty)property), -1);
            }
            else
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Adds the given property.
        /// </summary>
        /// <param name="property">Property to add.</param>
        public void Add(Bentley.ECObjects.Schema.IECProperty property)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Adds a base class to this class.
        /// </summary>
        /// <param name="baseClass">Base class to add.</param>
        public void AddBaseClass(Bentley.ECObjects.Schema.IECClass baseClass)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The base classes for this class or null if none exist. Will always return null when used via InstantiateSchema API on real class.
        /// </summary>
        public Bentley.ECObjects.Schema.IECClass[] BaseClasses
        {
            get
            {
                return RealClass.BaseClasses;
            }
        }

        /// <summary>
        /// Clears all properties from this class.
        /// </summary>
        public void Clear()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Creates an instance of the class.
        /// </summary>
        /// <returns>The created instance.</returns>
        public Bentley.ECObjects.Instance.IECInstance CreateInstance(int initialPropertyValueCount)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Creates an instance of the class.
        /// </summary>
        /// <returns>The created instance.</returns>
        public Bentley.ECObjects.Instance.IECInstance CreateInstance()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Finds a property local to this class WITHOUT checking base classes.
        /// </summary>
        /// <param name="propertyName">The property name.</param>
        /// <returns>The specified property.</returns>
        public Bentley.ECObjects.Schema.IECProperty FindLocalProperty(string propertyName)
        {
            return RealClass.FindLocalProperty(propertyName);
        }

        /// <summary>
        /// Enumerates all properties in this class. (Both local and base class properties. Equivalent to foreach(IECProperty prop in myClass) syntax.)
        /// </summary>
        /// <returns>IEnumerator of ECProperties</returns>
        public IEnumerator<Bentley.ECObjects.Schema.IECProperty> GetEnumerator(bool includeBaseClassProperties)
        {
            return RealClass.GetEnumerator(includeBaseClassProperties);
        }

        /// <summary>
        /// Does this class have any base classes?
        /// </summary>
        public bool HasBaseClasses
        {
            get
            {
                return RealClass.HasBaseClasses;
            }
        }

        /// <summary>
        /// Returns true if this class is the same as testClass, or it if is derived from testClass
        /// </summary>
        public bool Is(Bentley.ECObjects.Schema.IECClass testClass)
        {
            return RealClass.Is(testClass);
        }

        /// <summary>
        /// Gets/Sets a flag indicating whether this class is a custom attribute class.
        /// </summary>
        public bool IsCustomAttribute
        {
            get
            {
                return RealClass.IsCustomAttribute;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Get/Sets a flag indicating whether this class is a domain class.
        /// </summary>
        public bool IsDomainClass
        {
            get
            {
                return RealClass.IsDomainClass;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Gets/Sets a flag indicating whether this class is a struct.
        /// </summary>
        public bool IsStruct
        {
            get
            {
                // Always reports a struct, whatever RealClass says, because a ratio is exposed as
                // a struct value.
                return true;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Removes the specified property.
        /// </summary>
        public void Remove(string propertyName)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Removes a base class from this class.
        /// </summary>
        /// <param name="baseClass">Base class to remove.</param>
        public void RemoveBaseClass(Bentley.ECObjects.Schema.IECClass baseClass)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Get the schema that owns this class.
        /// </summary>
        public Bentley.ECObjects.Schema.IECSchema Schema
        {
            get { return RealClass.Schema; }
        }

        /// <summary>
        /// Traverses the base classes of this class. It is important to note that if the recursive argument is set to true, then you will get called multiple times for any classes in the inheritance chain. 
        /// </summary>
        /// <param name="traverseMethod">Method to call for each base class traversed.</param>
        /// <param name="recursive">Is the traversal to be recursive?</param>
        /// <param name="arg">Arbitrary user data. Will be passed to delegate.</param>
        /// <returns>False if the traversal was stopped early.</returns>
        public bool TraverseBaseClasses(Bentley.ECObjects.Schema.TraverseBaseClassesDelegate traverseMethod, bool recursive, object arg)
        {
            return RealClass.TraverseBaseClasses(traverseMethod, recursive, arg);
        }

        public Bentley.ECObjects.Schema.IECProperty this[string propertyName]
        {
            get { return RealClass[propertyName]; }
        }

        #endregion

        #region IExpandable<IECDerivationContainer<IECClass>> Members

        /// <summary>
        /// Adds a derived class to this class.
        /// </summary>
        /// <param name="derivedClass">Derived class to add.</param>
        public bool AddDerivedClass(Bentley.ECObjects.Schema.IECClass derivedClass)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Signal that something in this class has changed.
        /// </summary>
        /// <param name="changeInfo">Kind of change.</param>
        public void ClassChanged(Bentley.ECObjects.Schema.ClassChangeInfo changeInfo)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Gets any derived classes this class might have (empty list if none).
        /// </summary>
        public IEnumerable<Bentley.ECObjects.Schema.IECClass> DerivedClasses
        {
            get { return RealClass.DerivedClasses; }
        }

        /// <summary>
        /// Does this class have any derived classes?
        /// </summary>
        public bool HasDerivedClasses
        {
            get { return RealClass.HasDerivedClasses; }
        }

        /// <summary>
        /// Gets an enumerable of all properties in this class. (Both local and base class properties.)
        /// </summary>
        /// <param name="includeBaseClassProperties">Include base class properties?</param>
        /// <returns>IEnumerable of ECProperties</returns>
        public IEnumerable<Bentley.ECObjects.Schema.IECProperty> Properties(bool includeBaseClassProperties)
        {
            return RealClass.Properties(includeBaseClassProperties);
        }

        /// <summary>
        /// Removes the specified property.
        /// </summary>
        /// <param name="propertyName">Name of the property to remove.</param>
        /// <param name="options">Options to use when dealing with derived classes.</param>
        public void Remove(string propertyName, Bentley.ECObjects.Schema.ChangeOptions options)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Removes a base class from this class.
        /// </summary>
        /// <param name="baseClass">Base class to remove.</param>
        /// <param name="options">How to update derived class.</param>
        public void RemoveBaseClass(Bentley.ECObjects.Schema.IECClass baseClass, Bentley.ECObjects.Schema.ChangeOptions options)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Remove a derived class from this class.
        /// </summary>
        /// <param name="derivedClass">Derived class to remove.</param>
        public bool RemoveDerivedClass(Bentley.ECObjects.Schema.IECClass derivedClass, Bentley.ECObjects.Schema.ChangeOptions options)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Traverses the derived classes of this class. It is important to note that if the recursive argument is set to true, then you will get called multiple times for any classes in the inheritance chain. 
        /// </summary>
        /// <param name="traverseMethod">Method to call for each derived class traversed.</param>
        /// <param name="recursive">Is the traversal to be recursive?</param>
        /// <param name="arg">Arbitrary user data. Will be passed to delegate.</param>
        /// <returns>False if the traversal was stopped early.</returns>
        public bool TraverseDerivedClasses(Bentley.ECObjects.Schema.TraverseDerivedClassesDelegate traverseMethod, bool recursive, object arg)
        {
            return RealClass.TraverseDerivedClasses(traverseMethod, recursive, arg);
        }
        #endregion

        #region IEnumerable<IECProperty> Members

        /// <summary>
        /// Enumerates all local properties in this class. (Does NOT fix up any base class information! This enumerator enumerates only what is stored in this class.)
        /// </summary>
        /// <returns>IEnumerator of ECProperties</returns>
        public IEnumerator<Bentley.ECObjects.Schema.IECProperty> GetEnumerator()
        {
            return RealClass.GetEnumerator() as IEnumerator<Bentley.ECObjects.Schema.IECProperty>;
        }

        /// <summary>
        /// Enumerates all local properties in this class. (Does NOT fix up any base class information!  This enumerator enumerates only what is stored in this class.)
        /// </summary>
        /// <returns>IEnumerator of ECProperties</returns>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return RealClass.GetEnumerator();
        }

        #endregion

        #region IExternalMetadataContainer Members

        /// <summary>
        /// Descriptive text (such as what is shown in tool tips) for this object. Getting the value will make the resolver active if it had been suppressed.
        /// </summary>
        public string Description
        {
            get
            {
                return RealClass.Description;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Determines if this type can override another type (i.e. this type is more precise or derived).
        /// </summary>
        /// <param name="overrideType">Test this type to see if it overrides this one.</param>
        /// <returns>True if this type can indeed override the passed in type.</returns>
        public bool CanOverride(Bentley.ECObjects.Schema.IECType overrideType)
        {
            return RealClass.CanOverride(overrideType);
        }

        public Bentley.ECObjects.Instance.IECPropertyValue CreateArrayMember(Bentley.ECObjects.Instance.IECArrayValue owningArray, int arrayIndex)
        {
            throw new NotImplementedException();
        }

        public void Dump(System.IO.TextWriter output, string linePrefix)
        {
            RealClass.Dump(output, linePrefix);
        }

        public string DisplayLabel
        {
            get
            {
                return RealClass.DisplayLabel;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public string Name
        {
            get
            {
                return RealClass.Name;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Has the DisplayLabel property been explicitly set?
        /// </summary>
        public bool IsDisplayLabelDefined
        {
            get
            {
                return RealClass.IsDisplayLabelDefined;
            }
        }

        #endregion

        #region IECCustomAttributeContainer Members

        /// <summary>
        /// Add Unique Custom Attributes from this object and our base object to the passed in list
        /// </summary>
        /// <param name="returnList">List of IECInstances to add to</param>
        public void AddUniqueCustomAttributesToList(List<Bentley.ECObjects.Instance.IECInstance> returnList)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Add Unique Primary Custom Attributes from this object and our base object to the passed in list
        /// </summary>
        /// <param name="returnList">List of IECInstances to add to</param>
        public void AddUniquePrimaryCustomAttributesToList(List<Bentley.ECObjects.Instance.IECInstance> returnList)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Return delegate's base object's IECCustomAttributeContainer objects. 
        /// </summary>
        /// <returns>IECCustomAttributeContainer[] or NULL</returns>
        public Bentley.ECObjects.Schema.IECCustomAttributeContainer[] GetBaseContainers()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Gets a custom attribute class. This API will get you the CA whether you are NOT sure whether the CA was defined on the "Primary" container or the "Supplementary" container. 
        /// </summary>
        /// <param name="classDefinition">CA Class</param>
        public Bentley.ECObjects.Instance.IECInstance GetCustomAttributes(Bentley.ECObjects.Schema.IECClass classDefinition)
        {
            return RealClass.GetCustomAttributes(classDefinition);
        }

        /// <summary>
        /// Gets a custom attribute class by name. This API will get you the CA whether you are NOT sure whether the CA was defined on the "Primary" container or the "Supplementary" container. 
        /// </summary>
        /// <param name="className">CA Class name</param>
        public Bentley.ECObjects.Instance.IECInstance GetCustomAttributes(string className)
        {
            return RealClass.GetCustomAttributes(className);
        }

        /// <summary>
        /// Gets all custom attributes. This API will get you the CA whether you are NOT sure whether the CA was defined on the "Primary" container or the "Supplementary" container. 
        /// </summary>
        /// <returns>CustomAttributes applied to this object</returns>
        public Bentley.ECObjects.Instance.IECInstance[] GetCustomAttributes()
        {
            return RealClass.GetCustomAttributes();
        }

        /// <summary>
        /// Gets a primary custom attribute class. Primary Custom Attributes are the CustomAttribute instances attached directly to this object, as opposed to supplementary CAs. If you opened a schema.xml, the CAs on that schema would be Primary. A CA on a class in the schema.xml would also be primary. 
        /// </summary>
        /// <param name="classDefinition">CA Class</param>
        public Bentley.ECObjects.Instance.IECInstance GetPrimaryCustomAttributes(Bentley.ECObjects.Schema.IECClass classDefinition)
        {
            return RealClass.GetPrimaryCustomAttributes(classDefinition);
        }

        /// <summary>
        /// Gets a primary custom attribute class by name. Primary Custom Attributes are the CustomAttribute instances attached directly to this object, as opposed to supplementary CAs. If you opened a schema.xml, the CAs on that schema would be Primary. A CA on a class in the schema.xml would also be primary. 
        /// </summary>
        /// <param name="className">CA Class name</param>
        public Bentley.ECObjects.Instance.IECInstance GetPrimaryCustomAttributes(string className)
        {
            return RealClass.GetPrimaryCustomAttributes(className);
        }

        /// <summary>
        /// Gets all primary custom attributes. Primary Custom Attributes are the CustomAttribute instances attached directly to this object, as opposed to supplementary CAs. If you opened a schema.xml, the CAs on that schema would be Primary. A CA on a class in the schema.xml would also be primary. 
        /// </summary>
        public Bentley.ECObjects.Instance.IECInstance[] GetPrimaryCustomAttributes()
        {
            return RealClass.GetPrimaryCustomAttributes();
        }

        /// <summary>
        /// Test the container for existance of named class. This API will find you the CA whether you are NOT sure whether the CA was defined on the "Primary" container or the "Supplementary" container. 
        /// </summary>
        /// <param name="classDefinition">CA Class</param>
        public bool IsDefined(Bentley.ECObjects.Schema.IECClass classDefinition)
        {
            return RealClass.IsDefined(classDefinition);
        }

        /// <summary>
        /// Test the container for existance of a named class by name. This API will find you the CA whether you are NOT sure whether the CA was defined on the "Primary" container or the "Supplementary" container. 
        /// </summary>
        /// <param name="className">CA Class name</param>
        public bool IsDefined(string className)
        {
            return RealClass.IsDefined(className);
        }

        /// <summary>
        /// Test the primary container for existance of named class. Primary Custom Attributes are the CustomAttribute instances attached directly to this object, as opposed to supplementary CAs. If you opened a schema.xml, the CAs on that schema would be Primary. A CA on a class in the schema.xml would also be primary. 
        /// </summary>
        /// <param name="classDefinition">CA Class</param>
        public bool IsPrimaryDefined(Bentley.ECObjects.Schema.IECClass classDefinition)
        {
            return RealClass.IsPrimaryDefined(classDefinition);
        }

        /// <summary>
        /// Test the primary container for existance of a named class by name. Primary Custom Attributes are the CustomAttribute instances attached directly to this object, as opposed to supplementary CAs. If you opened a schema.xml, the CAs on that schema would be Primary. A CA on a class in the schema.xml would also be primary. 
        /// </summary>
        /// <param name="className">CA Class name</param>
        public bool IsPrimaryDefined(string className)
        {
            return RealClass.IsPrimaryDefined(className);
        }

        /// <summary>
        /// Remove a Custom Attribute from the consolidated list, whether it is owned by this object or not.
        /// </summary>
        public bool RemoveConsolidatedCustomAttribute(Bentley.ECObjects.Schema.IECClass classDefinition)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Remove a Custom Attribute from the consolidated list, whether it is owned by this object or not.
        /// </summary>
        public bool RemoveConsolidatedCustomAttribute(string className)
        {
            throw new
                NotImplementedException();
        }

        /// <summary>
        /// Remove a named Custom Attribute from the list. 
        /// </summary>
        /// <param name="classDefinition">CA Class</param>
        public bool RemoveCustomAttribute(Bentley.ECObjects.Schema.IECClass classDefinition)
        {
            throw new
                NotImplementedException();
        }

        /// <summary>
        /// Remove a named Custom Attribute from the list. 
        /// </summary>
        /// <param name="className">CA Class</param>
        public bool RemoveCustomAttribute(string className)
        {
            throw new
                NotImplementedException();
        }

        /// <summary>
        /// Set a CustomAttribute which comes from an external (supplementing) source. 
        /// </summary>
        public void SetConsolidatedCustomAttribute(Bentley.ECObjects.Instance.IECInstance customAttributeInstance)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Set a named Custom Attribute in the list. 
        /// </summary>
        public void SetCustomAttribute(Bentley.ECObjects.Instance.IECInstance customAttributeInstance)
        {
            throw new
                NotImplementedException();
        }

        /// <summary>
        /// Gets a primary or supplementary custom attribute, restricting to those defined only in the schema that this container is defined in.
        /// </summary>
        public Bentley.ECObjects.Instance.IECInstance GetLocalCustomAttributes(string customAttributeClassName)
        {
            return RealClass.GetLocalCustomAttributes(customAttributeClassName);
        }

        /// <summary>
        /// Gets a primary or supplementary custom attribute, restricting to those defined only in the schema that this container is defined in.
        /// </summary>
        public Bentley.ECObjects.Instance.IECInstance GetLocalCustomAttributes(Bentley.ECObjects.Schema.IECClass customAttributeClass)
        {
            return RealClass.GetLocalCustomAttributes(customAttributeClass);
        }

        /// <summary>
        /// Gets a primary or supplementary custom attribute, restricting to those defined only in the schema that this container is defined in.
        /// </summary>
        public IList<Bentley.ECObjects.Instance.IECInstance> GetLocalCustomAttributes()
        {
            return RealClass.GetLocalCustomAttributes();
        }

        /// <summary>
        /// Gets a primary custom attribute, restricting to those defined only in the schema that this container is defined in.
        /// </summary>
        public Bentley.ECObjects.Instance.IECInstance GetLocalPrimaryCustomAttributes(string customAttributeClassName)
        {
            return RealClass.GetLocalPrimaryCustomAttributes(customAttributeClassName);
        }

        /// <summary>
        /// Gets a primary custom attribute, restricting to those defined only in the schema that this container is defined in.
        /// </summary>
        public Bentley.ECObjects.Instance.IECInstance GetLocalPrimaryCustomAttributes(Bentley.ECObjects.Schema.IECClass customAttributeClass)
        {
            return RealClass.GetLocalPrimaryCustomAttributes(customAttributeClass);
        }

        /// <summary>
        /// Gets a primary custom attribute, restricting to those defined only in the schema that this container is defined in.
        /// </summary>
        public IList<Bentley.ECObjects.Instance.IECInstance> GetLocalPrimaryCustomAttributes()
        {
            return RealClass.GetLocalPrimaryCustomAttributes();
        }

        public bool IsContainerSupplemented()
        {
            return RealClass.IsContainerSupplemented();
        }

        /// <summary>
        /// Remove a Custom Attribute from the supplemental list, if it is exists
        /// </summary>
        public bool RemoveSupplementedCustomAttribute(Bentley.ECObjects.Schema.IECClass classDefinition)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Remove a Custom Attribute from the supplemental list, if it is exists
        /// </summary>
        public bool RemoveSupplementedCustomAttribute(string className)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Set a CustomAttribute which comes from an external (supplementing) source. 
        /// </summary>
        public void SetSupplementedCustomAttribute(Bentley.ECObjects.Instance.IECInstance customAttributeInstance)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// This API is most likely to be called only from the serializer or during disposal.
        /// </summary>
        public void UnsupplementContainer()
        {
            throw new NotImplementedException();
        }

        #endregion

        #region IExtensibleMetadata Members

        /// <summary>
        /// Interface for reading and removing extended data values.
        /// </summary>
        public Bentley.Collections.IReadAndRemoveNamedValues<object> ExtendedData
        {
            get { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Interface for adding and setting extended data values.
        /// </summary>
        public Bentley.Collections.IAddAndSetNamedValues<object> ExtendedDataValueSetter
        {
            get { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Set the Name and Display Label. Name must be different from but not treated similarly to the current name.
        /// </summary>
        public void SetName(string newName, string newDisplayLabel, ChangeOptions options)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// If this structs requires a custom py/c++ serializer which the *front-end* should use, this is the name of the serializer. 
        /// </summary>
        public string CustomStructSerializerName
        {
            get { return RealClass.CustomStructSerializerName; }
        }

        /// <summary>
        /// Does this struct require a custom py/c++ serializer? Note that this does not necessarily mean that it requires a *custom* serializer associated with this schema.
        /// </summary>
        public bool RequiresCustomStructSerializer
        {
            get { return RealClass.RequiresCustomStructSerializer; }
        }
        #endregion

        #region IECInvariantDisplayStrings Members

        /// <summary>
        /// The invariant (USEnglish) description of the type
        /// </summary>
        public string InvariantDescription
        {
            // Invariant strings are fixed here and are not read from RealClass.
            get { return "LightweightRatioType"; }
        }

        /// <summary>
        /// The invariant (USEnglish) display label of the type
        /// </summary>
        public string InvariantDisplayLabel
        {
            get { return "QRS:Ratio Thingy"; }
        }

        #endregion

        public double GetDoubleValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            throw new NotImplementedException();
        }

        public int GetIntValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            throw new NotImplementedException();
        }

        public object GetNativeValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            Ratio retVal;
            // The value delegate fills the Ratio; this type reads no storage of its own.
            m_valueDelegate(out retVal, instanceData, propertyData, arrayIndex, propVal);
            return retVal;
        }

        public string GetStringValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            Ratio retVal;
            m_valueDelegate(out retVal, instanceData, propertyData, arrayIndex, propVal);
            // Display text differs from the XML text: a decimal shows only its value, and a
            // fraction shows "n:d", for example 3:4. It carries no type prefix, so RatioFromString
            // cannot read it back.
            if (retVal.RatioType == RatioType.Decimal)
            {
                return string.Format("{0}", retVal.DecimalRatio);
            }
            else
            {
                return string.Format("{0}:{1}", retVal.Numerator, retVal.Denominator);
            }
        }

        public string GetXmlStringValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            throw new NotImplementedException();
        }

        public Bentley.ECObjects.Lightweight.ReadOnlyDelegate IsReadOnlyDelegate
        {
            get
            {
                return m_instanceReadOnlyDelegate;
            }
            set
            {
                m_instanceReadOnlyDelegate = value;
            }
        }

        public void SetDoubleValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, double value)
        {
            // With no set delegate the property counts as read-only, so that check comes before
            // the conversion error.
            if (null == m_setDelegate)
                throw new Bentley.ECObjects.ECObjectsException.ReadOnly(propVal);

            // Even a writable ratio cannot be set from a double, since that would not say whether
            // it is a decimal or a fraction.
            throw new Bentley.ECObjects.ECObjectsException.CantConvert("double", Name);
        }

        public void SetIntValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, int value)
        {
            if (null == m_setDelegate)
                throw new Bentley.ECObjects.ECObjectsException.ReadOnly(propVal);

            throw new Bentley.ECObjects.ECObjectsException.CantConvert("int", Name);
        }

        public void SetNativeValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, object value)
        {
            if (null == m_setDelegate)
                throw new Bentley.ECObjects.ECObjectsException.ReadOnly(propVal);

            // Validation runs before the cast, so the value is checked by the property before the
            // unboxing cast to Ratio, which throws on a value of another type.
            propVal.Validate(value);
            Ratio ratio = (Ratio)value;
            // The ratio is passed by ref as the delegate signature requires; the delegate may
            // change the local copy, which is then dropped.
            m_setDelegate(instanceData, propertyData, arrayIndex, propVal, ref ratio);
        }

        public void SetStringValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, string value)
        {
            throw new Bentley.ECObjects.ECObjectsException.CantConvert("string", Name);
        }

        public void SetXmlStringValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, string value)
        {
            // Text that cannot be parsed becomes Ratio.Empty and is still stored, so bad XML text
            // clears the value instead of being rejected; only an unknown type name throws.
            Ratio ratio = RatioFromString(value);
            this.SetNativeValue(instanceData, propertyData, arrayIndex, propVal, ratio);
        }

        public bool TryGetDoubleValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, out double doubleValue)
        {
            throw new NotImplementedException();
        }

        public bool TryGetIntValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, out int intValue)
        {
            throw new NotImplementedException();
        }

        public bool TryGetNativeValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, out object nativeValue)
        {
            // Always reports success; any failure in the value delegate comes out as an exception.
            nativeValue = GetNativeValue(instanceData, propertyData, arrayIndex, propVal);

            return true;
        }

        public bool TryGetStringValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, out string stringValue)
        {
            throw new NotImplementedException();
        }

        public bool TryGetXmlStringValue(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, out string stringValue)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Always final. The setter ignores its value, so assignments have no effect.
        /// </summary>
        public bool IsFinal
        {
            get
            {
                return true;
            }
            set
            {               
            }
        }

        public Bentley.ECObjects.Instance.IECInstance GetCustomAttributes(string schemaName, string className)
        {
            return RealClass.GetCustomAttributes(schemaName, className);
        }

        public Bentley.ECObjects.Instance.IECInstance GetLocalCustomAttributes(string schemaName, string customAttributeClassName)
        {
            return RealClass.GetLocalCustomAttributes(schemaName, customAttributeClassName);
        }

        public Bentley.ECObjects.Instance.IECInstance GetLocalPrimaryCustomAttributes(string schemaName, string customAttributeClassName)
        {
            return RealClass.GetLocalPrimaryCustomAttributes(schemaName, customAttributeClassName);
        }

        public Bentley.ECObjects.Instance.IECInstance GetPrimaryCustomAttributes(string schemaName, string className)
        {
            return RealClass.GetPrimaryCustomAttributes(schemaName, className);
        }

        public bool IsDefined(string schemaName, string className)
        {
            return RealClass.IsDefined(schemaName, className);
        }

        public bool IsPrimaryDefined(string schemaName, string className)
        {
            return RealClass.IsPrimaryDefined(schemaName, className);
        }

        public bool RemoveCustomAttribute(string schemaName, string className)
        {
            throw new NotImplementedException();
        }

        public bool RemoveSupplementedCustomAttribute(string schemaName, string className)
        {
            throw new NotImplementedException();
        }

        #region nested classes

        /// <summary>
        /// Nested class for lightweight access to a ratio struct value with binary formatting.
        /// </summary>
        internal class LightweightBinaryFormattableValue : Bentley.ECObjects.Lightweight.LightweightStructValue, IECBinaryFormattableValue
        {
            public LightweightBinaryFormattableValue(Bentley.ECObjects.Lightweight.IECLightweightContainer container, Bentley.ECObjects.Lightweight.LightweightProperty property, int arrayIndex)
                : base(container, property, arrayIndex)
            {
            }

            #region IECBinaryFormattableValue Members

            public byte[] ByteArrayValue
            {
                get
                {
                    // The native value is unboxed to Ratio; this throws if the stored value has
                    // any other type.
                    return RatioToByteArrayValue((Ratio)this.NativeValue);
                }

                set
                {                        
                    Ratio ratio = ByteArrayValueToRatio(value);
                    // Setting goes through NativeValue so the change is stored through the type's
                    // set delegate and change notification is raised.
                    this.NativeValue = ratio;
                }
            }

            #endregion

            public override object NativeValue 
            { 
                get
                {
                    Bentley.ECObjects.Lightweight.LightweightInstance instance = this.Instance as Bentley.ECObjects.Lightweight.LightweightInstance;
                    Bentley.ECObjects.Lightweight.LightweightProperty thisProperty = this.Property as Bentley.ECObjects.Lightweight.LightweightProperty;
                    // The property type decides the path: a lightweight type reads through its
                    // delegates, and any other type falls back to the base struct value.
                    Bentley.ECObjects.Lightweight.IECLightweightType lightweightType = Property.Type as Bentley.ECObjects.Lightweight.IECLightweightType;

                    if (null != lightweightType)
                    {
                        return lightweightType.GetNativeValue(instance.InstanceData, thisProperty.PropertyData, ArrayIndex, this);
                    }
                    else
                    {
                        return base.NativeValue;
                    }
                }

                set
                {
                    Bentley.ECObjects.Lightweight.LightweightInstance instance = this.Instance as Bentley.ECObjects.Lightweight.LightweightInstance;
                    Bentley.ECObjects.Lightweight.LightweightProperty thisProperty = this.Property as Bentley.ECObjects.Lightweight.LightweightProperty;
                    Bentley.ECObjects.Lightweight.IECLightweightType lightweightType = Property.Type as Bentley.ECObjects.Lightweight.IECLightweightType;

                    if (null != lightweightType)
                    {
                        lightweightType.SetNativeValue(instance.InstanceData, thisProperty.PropertyData, ArrayIndex, this, value);
                        // Listeners are told only after the set delegate succeeded; the base path
                        // does its own notification.
                        instance.OnECPropertyValueChanged(this);
                    }
                    else
                    {
                        base.NativeValue = value;
                    }
                }
            }

            public override bool TryGetNativeValue(out object nativeValue)
            {
                Bentley.ECObjects.Lightweight.LightweightInstance instance = this.Instance as Bentley.ECObjects.Lightweight.LightweightInstance;
                Bentley.ECObjects.Lightweight.LightweightProperty thisProperty = this.Property as Bentley.ECObjects.Lightweight.LightweightProperty;
                Bentley.ECObjects.Lightweight.IECLightweightType lightweightType = Property.Type as Bentley.ECObjects.Lightweight.IECLightweightType;

                if (null != lightweightType)
                {
                    nativeValue = lightweightType.GetNativeValue(instance.InstanceData, thisProperty.PropertyData, ArrayIndex, this);
                    return true;
                }
                else
                {
                    return base.TryGetNativeValue(out nativeValue);
                }
            }

            /// <summary>
            /// Get/Set the string representation of XML properties of this value. This is used to populate instances from or add the instances to an XML (usually .ECClass.xml) file.
            /// </summary>
            public override string XmlStringValue 
            {
                get
                {
                    return base.XmlStringValue;
                }
                set
                {
                    string xmlWithTags = value;
                    // Strips an enclosing element named after the access string. For access string
                    // "R" and "<R>x</R>", it starts at index 3 ("<R>" is length+2) and takes
                    // 8-(2*1+5)=1 character, giving "x". This assumes exactly "<name>" and
                    // "</name>" with no attributes or whitespace.
                    if (xmlWithTags.StartsWith(@"<" + this.AccessString))
                    {
                        xmlWithTags = xmlWithTags.Substring(this.AccessString.Length + 2, xmlWithTags.Length - ((this.AccessString.Length * 2) + 5));
                    }
                    Bentley.ECObjects.Lightweight.LightweightInstance instance = this.Instance as Bentley.ECObjects.Lightweight.LightweightInstance;
                    Bentley.ECObjects.Lightweight.LightweightProperty thisProperty = this.Property as Bentley.ECObjects.Lightweight.LightweightProperty;
                    Bentley.ECObjects.Lightweight.IECLightweightType lightweightType = Property.Type as Bentley.ECObjects.Lightweight.IECLightweightType;

                    if (null != lightweightType)
                    {
                        lightweightType.SetXmlStringValue(instance.InstanceData, thisProperty.PropertyData, ArrayIndex, this, xmlWithTags);
                    }
                    else
                    {
                        // The fallback passes the original text, tags included, not the stripped
                        // text.
                        base.XmlStringValue = value;
                    }
                }
            }
        }

        #endregion

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, ref Ratio value);
        public delegate void ValueDelegate(out Ratio ratio, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue);
    }

    [ValueProvider(typeof(int))]
    public class IntegerEntry : IComparable, IValueProvider<int>, IValueProvider, IAssignable
    {
        int m_value;
        public IntegerEntry() { }
        public IntegerEntry(int value) { m_value = value; }
        /// <summary>
        /// The frozen flag is accepted but not stored, so the object stays mutable.
        /// </summary>
        public IntegerEntry(int value, bool isFrozen) { m_value = value;}
        public int Value {   
            get { return m_value; }
            set { m_value = value; }
        }

        #region IComparable Members

        /// <summary>
        /// Any object that is not an IntegerEntry, null included, is ordered before this one.
        /// </summary>
        int IComparable.CompareTo(object obj)
        {
            IntegerEntry intEntry = obj as IntegerEntry;
            if (intEntry != null)
                return m_value.CompareTo(intEntry.Value);
            else
                return -1;
        }

        #endregion

        #region IValueProvider Members

        Type IValueProvider.ValueClrType { get { return typeof(int); } }
        /// <summary>
        /// Setting unboxes to Int32, so a boxed value of any other numeric type throws.
        /// </summary>
        object IValueProvider.ValueAsObject { get { return Value; } set { Value = (Int32)value; } }

        #endregion

        #region IAssignable Members

        /// <summary>
        /// Only another IntegerEntry can be assigned from; anything else, null included, throws.
        /// </summary>
        public void Assign(object assignFrom)
        {
            IntegerEntry fromObj = assignFrom as IntegerEntry;
            if (fromObj != null)
            {
                m_value = fromObj.Value;
                return;
            }
            throw new ArgumentOutOfRangeException("assignFrom");
        }

        #endregion
    }
    [AttributeUsage(AttributeTargets.Class, Inherited = true, AllowMultiple = false)]
    public sealed class ValueProviderAttribute : Attribute
    {
        private Type m_clrType;
        public ValueProviderAttribute(Type clrType)
        {
            m_clrType = clrType;
        }
        public Type ClrType { get { return m_clrType; } }

        public static Type GetValueProviderType(Type type)
        {
            // AllowMultiple is false, so at most one attribute is found, inherited from a base
            // class if the type itself has none.
            object[] valueProviderAttributes = type.GetCustomAttributes(typeof(ValueProviderAttribute), true);
            for (int i = 0; i < valueProviderAttributes.Length; i++)
            {
                // The loop returns on its first pass; it acts as "first attribute or null".
                return ((ValueProviderAttribute)valueProviderAttributes[i]).ClrType;
            }
            // A type without the attribute gives null, which GetEntryTypeName then maps to the
            // type's own name.
            return null;
        }

        public static string GetEntryTypeName(Type type)
        {
            Type entryType = GetValueProviderType(type);
            // Known value types map to fixed schema names; others, or types with no attribute, use
            // the decorated type's own CLR name, not the value type's name. IntegerEntry, for
            // example, maps to "int".
            if (entryType == typeof(Double))
                return "double";
            else if (entryType == typeof(Int32))
                return "int";
            else if (entryType == typeof(Int64))
                return "long";
            else if (entryType == typeof(Boolean))
                return "boolean";
            else if (entryType == typeof(Bentley.GeometryNET.DPoint3d))
                return "point3d";
            else if (entryType == typeof(Bentley.GeometryNET.DPoint2d))
                return "point2d";
            else if (entryType == typeof(DateTime))
                return "dateTime";
            else
                return type.Name;
        }
    }
}
