using System;
using System.Collections.Generic;
using System.ComponentModel;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.Objects
{
    /*-----------------------------------------------------------------------------**//**
    *
    * Lightweight struct type that exposes an option entry handle as an EC struct property.
    *
    +----------1--------2---------3---------4---------5---------6---------7---------8-------*/
    public class LightweightOptionType : IECClass, IEnumerable<IECProperty>, IECSetName, IECStructType, IECLightweightType, IGenericTypeProvider, IHandleStructMemberDelegates
    {
        private LightweightClass    m_realClass;
        private ValueDelegate       m_valueDelegate;
        private SetDelegate         m_setDelegate;
        private IsNullDelegate      m_isNullDelegate;
        private ReadOnlyDelegate    m_instanceReadOnlyDelegate;

        /// <summary>
        /// Only the get and set delegates are given here. The null and read-only delegates are
        /// optional and are assigned through their properties afterwards.
        /// </summary>
        public LightweightOptionType (ValueDelegate getDelegate, SetDelegate setDelegate)
        {
            m_valueDelegate = getDelegate;
            m_setDelegate   = setDelegate;
        }
        
        /// <summary>
        /// Turns a handle into the five-byte binary form read by ByteArrayValue.
        /// </summary>
        private static byte[] OptionEntryHandleToByteArrayValue (OptionEntryHandle handle)
            {
            // Packs the handle into five bytes: the integer in little-endian order in bytes 0 to
            // 3, then the frozen flag in byte 4 as 1 or 0. For example, 258 not frozen gives {2,
            // 1, 0, 0, 0}, and -1 frozen gives {255, 255, 255, 255, 1}.
            Byte[] value = {(Byte) ((handle.IntValue & 0x000000FF) >> 0),  (Byte) ((handle.IntValue & 0x0000FF00) >> 8), (Byte) ((handle.IntValue & 0x00FF0000) >> 16), (Byte) ((handle.IntValue & 0xFF000000) >> 24), handle.IsFrozen ? (Byte) 1 : (Byte) 0};

            return value;
            }
    
        /// <summary>
        /// Turns the five-byte form back into a handle; the reverse of
        /// OptionEntryHandleToByteArrayValue.
        /// </summary>
        private static OptionEntryHandle ByteArrayValueToOptionEntryHandle (Byte[] value)
            {
            // Reverses the packing above, so the array must hold at least five bytes. A top byte
            // of 128 or more wraps into a negative int, so {255, 255, 255, 255, x} reads back as
            // -1 and negative values round-trip.
            int                 oeh = value[0] + (value[1] << 8) + (value[2] << 16) + (value[3] << 24);
            // Only the exact byte 1 counts as frozen; 0 and every other byte value read as not
            // frozen.
            bool                isFrozen = (1 == value[4]);

            return new OptionEntryHandle (oeh, isFrozen);
            }

        public LightweightClass RealClass
            {
            get
                {
                // The class is looked up on first use and cached. If the lookup yields no
                // LightweightClass, the field stays null and the lookup runs again on the next
                // call.
                if (null == m_realClass)
                    m_realClass = EntrySchema.Schema.GetClass("OptionEntryHandle") as LightweightClass;

        return m_realClass;
                }
            }

        public IsNullDelegate IsNullDelegate
            {
            get { return m_isNullDelegate; }
            set { m_isNullDelegate = value; }
            }

        public IECPropertyValue CreateValue (IECProperty property, IECValueContainer container)
            {
            IECLightweightContainer  lightweightContainer = container as IECLightweightContainer;
            // The value wrapper uses array index -1, meaning a non-array property. Containers that
            // are not lightweight are not supported.
            if (lightweightContainer != null)
                return new LightweightBinaryFormattableValue (lightweightContainer, (LightweightProperty) property, -1);
            throw new NotImplementedException ();
            }

        /// <summary>
        /// A struct value that also offers the five-byte binary form and routes reads and writes to
        /// the owning lightweight type's delegates.
        /// </summary>
        internal class LightweightBinaryFormattableValue : LightweightStructValue, IECBinaryFormattableValue
            {
            public LightweightBinaryFormattableValue (IECLightweightContainer container, LightweightProperty property, int arrayIndex) : base (container, property, arrayIndex)
                {
                }

            /// <summary>
            /// Gets the native ByteArray value of this property value. A <see cref="System.Byte"/>[]. URL, IGeometry, etc
            /// </summary>
            /// Though this is a native value as is DateTime, it is not Serializable. (Its fast to get, and the client does not need to form the value).
            public byte[] ByteArrayValue
                {
                get
                    {
                    // The getter casts NativeValue to a handle, so it needs a value that is not
                    // null.
                    return OptionEntryHandleToByteArrayValue ((OptionEntryHandle) NativeValue);
                    }
                set
                    {
                    OptionEntryHandle    newOptionEntryHandle = ByteArrayValueToOptionEntryHandle (value);
                    NativeValue = newOptionEntryHandle;
                    }
                }

            public bool IsFrozen 
                { 
                // A null value reads as not frozen, and a write to a null value is ignored.
                get { return !IsNull ? ((OptionEntryHandle) this.NativeValue).IsFrozen : false; }
                set { if (!IsNull) ((OptionEntryHandle) this.NativeValue).IsFrozen =  value; }
                }

            public override object NativeValue
                {
                get
                    {
                    // Reads through the type's delegates when the property type is lightweight;
                    // otherwise falls back to the base storage.
                    LightweightInstance         lwInstance  = this.Instance as LightweightInstance;
                    LightweightProperty         property    = this.Property as LightweightProperty;
                    IECLightweightType          lwType      = Property.Type as IECLightweightType;

                    if (null != lwType)
                        return lwType.GetNativeValue (lwInstance.InstanceData, property.PropertyData, ArrayIndex, this);

                    return base.NativeValue;
                    }
                set
                    {
                    LightweightInstance         lwInstance  = this.Instance as LightweightInstance;
                    LightweightProperty         property    = this.Property as LightweightProperty;
                    IECLightweightType          lwType      = Property.Type as IECLightweightType;

                    if (null != lwType)
                        {
                        // Only this path raises the change notification, and it raises it after
                        // the host has stored the value.
                        lwType.SetNativeValue (lwInstance.InstanceData, property.PropertyData, ArrayIndex, this, value);
                        lwInstance.OnECPropertyValueChanged (this);
                        }
                    else
                        base.NativeValue = value;
                    }
                }

            public override bool IsReadOnly
                {
                get
                    {
                    bool                isReadOnly = base.IsReadOnly;

                    // The base result can only be widened here: the type's delegate may make the
                    // value read-only, but it never clears a base read-only.
                    if (! isReadOnly)
                        {
                        LightweightInstance         lwInstance  = this.Instance as LightweightInstance;
                        LightweightProperty         property    = this.Property as LightweightProperty;
                        IECLightweightType          lwType      = Property.Type as IECLightweightType;

                        if (null != lwType && null != lwType.IsReadOnlyDelegate)
                            isReadOnly = lwType.IsReadOnlyDelegate (lwInstance.InstanceData, property.PropertyData, ArrayIndex, this);
                        }

                    return isReadOnly;
                    }
                }

            public override bool TryGetNativeValue (out object nativeValue)
                {
                LightweightInstance         lwInstance  = this.Instance as LightweightInstance;
                LightweightProperty         property    = this.Property as LightweightProperty;
                IECLightweightType          lwType      = Property.Type as IECLightweightType;

                if (null != lwType)
                    {
                    nativeValue = lwType.GetNativeValue (lwInstance.InstanceData, property.PropertyData, ArrayIndex, this);
                    return true;
                    }

                return base.TryGetNativeValue (out nativeValue);
                }

            public override string XmlStringValue
                {
                get
                    {
                    return base.XmlStringValue;
                    }
                set
                    {
                    System.Xml.XmlDocument      xmlDoc  = new System.Xml.XmlDocument();
                    // Clearing the resolver stops the parse from loading external entities or
                    // DTDs.
                    xmlDoc.XmlResolver = null;

                    try
                        {
                        // A string that is not XML leaves the document empty. The lookup below
                        // then finds no node, and the whole raw string is used as the value.
                        xmlDoc.LoadXml (value);
                        }
                    catch (System.Xml.XmlException)
                        {
                        }

                    // When the XML has an element at this property's access string, only that
                    // element's text is used. Otherwise the incoming string is passed through
                    // unchanged.
                    System.Xml.XmlNode                  baseNode        = xmlDoc.SelectSingleNode (AccessString);
                    string              stringValue     = (baseNode == null) ? value : baseNode.InnerText;
                    LightweightInstance         lwInstance  = this.Instance as LightweightInstance;
                    LightweightProperty         property    = this.Property as LightweightProperty;
                    IECLightweightType          lwType      = Property.Type as IECLightweightType;

                    if (null != lwType)
                        {
                        // Goes through SetStringValue, so the text must be in the "int,bool" form.
                        lwType.SetStringValue (lwInstance.InstanceData, property.PropertyData, ArrayIndex, this, stringValue);
                        }
                    else
                        base.XmlStringValue = value;
                    }

                }
            }
        
        /// <summary>
        /// Filled by the host to return the stored handle for the given instance, property and
        /// array index.
        /// </summary>
        public delegate void    ValueDelegate (out OptionEntryHandle optionEntryHandle, 
                                               object instanceData, 
                                               object propertyData,
                                               int arrayIndex, IECPropertyValue propValue);
        /// <summary>
        /// Called by the host to store a handle that has already passed validation.
        /// </summary>
        public delegate void    SetDelegate (  object instanceData,
                                               object propertyData,
                                               int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value);

        #region IECClass implementation

        /// <summary>
        /// Adds a property to this class. THrows an exception because properties are built in.
        /// </summary>
        public void Add (IECProperty property)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Adds a base class to this class. THrows an exception because properties are built in.
        /// </summary>
        public void AddBaseClass (IECClass baseClass)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// The base classes of this class. An array of <see cref="IECClass"/> objects.
        /// </summary>
        public IECClass[] BaseClasses
            {
            get { return RealClass.BaseClasses; }
            }

        /// <summary>
        /// Clears existing properties. Throws an exception because properties are built in.
        /// </summary>
        public void Clear ()
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Creates an instance with the given number of placeholder properties filled in by the implementation.
        /// </summary>
        public IECInstance CreateInstance (int initialPropertyValueCount)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Creates an instance with as many property values allocated as the implementation thinks will be accurate, in order to minimize resizeing.
        /// </summary>
        public IECInstance CreateInstance ()
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Finds a property local to this class.
        /// </summary>
        public IECProperty FindLocalProperty (string propertyName)
            {
            return RealClass.FindLocalProperty (propertyName);
            }

        /// <summary>
        /// Gets an enumerator.
        /// </summary>
        public IEnumerator<IECProperty> GetEnumerator (bool includeBaseClassProperties)
            {
            return RealClass.GetEnumerator (includeBaseClassProperties);
            }

        /// <summary>
        /// Returns whether this class has any base classes.
        /// </summary>
        public bool HasBaseClasses
            {
            get { return RealClass.HasBaseClasses; }
            }

        /// <summary>
        /// Returns whether this class is or is a derived from a specified class.
        /// </summary>
        /// <param name="testClass"></param>
        /// <returns></returns>
        public bool Is (IECClass testClass)
            {
            return RealClass.Is (testClass);
            }

        /// <summary>
        /// Gets/Sets whether this class is a Custom Attribute
        /// </summary>
        public bool IsCustomAttribute
            {
            get
                {
                return RealClass.IsCustomAttribute;
                }
            set
                {
                throw new NotImplementedException ();
                }
            }

        /// <summary>
        /// Gets/Sets whether this class is a domain class
        /// </summary>
        public bool IsDomainClass
            {
            get
                {
                return RealClass.IsDomainClass;
                }
            set
                {
                throw new NotImplementedException ();
                }
            }

        public bool IsStruct
            {
            get
                {
                // Always a struct type; the flag cannot be changed.
                return true;
                }
            set
                {
                throw new NotImplementedException ();
                }
            }

        /// <summary>
        /// Removes a property. Throws an exception because properties are built in.
        /// </summary>
        public void Remove (string propertyName)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Removes a base class. Throws an exception because base classes are built in.
        /// </summary>
        public void RemoveBaseClass (IECClass baseClass)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// The schema of this class 
        /// </summary>
        public IECSchema Schema
            {
            get { return RealClass.Schema; }
            }

        /// <summary>
        /// Calls the passed in method for each base class.
        /// </summary>
        public bool TraverseBaseClasses
            (
            TraverseBaseClassesDelegate traverseMethod,
            bool recursive,
            object arg
            )
            {
            return RealClass.TraverseBaseClasses (traverseMethod, recursive, arg);
            }

        /// <summary>
        /// Gets a property by name.
        /// </summary>
        public IECProperty this[string propertyName]
            {
            get { return RealClass[propertyName]; }
            }

        #endregion

        #region IECSchemaChildNode members

        /// <summary>
        /// Adds a derived class. Throws exception because this class has no derived classes.
        /// </summary>
        public bool AddDerivedClass (IECClass derivedClass)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Lets the class know the something that it contains or derives from has changed.
        /// This is here for performance reasons of updating the FullName on the projected class.
        /// </summary>
        public void ClassChanged (ClassChangeInfo changeInfo)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Returns an enumerable collection of the derived classes.
        /// </summary>
        public IEnumerable<IECClass> DerivedClasses
            {
            get { return RealClass.DerivedClasses; }
            }

        /// <summary>
        /// Returns whether or not this class has any derived classes.
        /// </summary>
        public bool HasDerivedClasses
            {
            get { return RealClass.HasDerivedClasses; }
            }

        /// <summary>
        /// Returns an enumberable collection of the properties in this ECClass instance.
        /// </summary>
        /// <param name="includeBaseClassProperties">Whether or not base class properties are included.</param>
        public IEnumerable<IECProperty> Properties (bool includeBaseClassProperties)
            {
            return RealClass.Properties (includeBaseClassProperties);
            }

        /// <summary>
        /// Throws exception since properties are built in
        /// </summary>
        public void Remove (string propertyName, ChangeOptions options)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Throws an exception since base classes are built in.
        /// </summary>
        public void RemoveBaseClass (IECClass baseClass, ChangeOptions options)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Throws exception because this class cannot have any derived classes
        /// </summary>
        public bool RemoveDerivedClass (IECClass derivedClass, ChangeOptions options)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Calls the passed in method for each derived class
        /// </summary>
        public bool TraverseDerivedClasses
            (
            TraverseDerivedClassesDelegate traverseMethod,
            bool recursive,
            object arg
            )
            {
            return RealClass.TraverseDerivedClasses (traverseMethod, recursive, arg);
            }

        #endregion

        #region IEnumerable members

        /// <summary>
        /// Gets an enumerator for the properties 
        /// </summary>
        public IEnumerator<IECProperty> GetEnumerator ()
            {
            return RealClass.GetEnumerator ();
            }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator ()
            {
            return RealClass.GetEnumerator ();
            }

        #endregion
    
        #region IECDescribed Members

        public string Description
            {
            get { return RealClass.Description; }
            set { throw new NotImplementedException (); }
            }

        #endregion

        #region IECOverride Members

        /// <summary>
        /// Check to see if this property can "override" the other.
        /// </summary>
        /// <param name="overrideType">Type to be overriden.</param>
        /// <returns>true if this type can override the other</returns>
        public bool CanOverride (IECType overrideType)
            {
            return RealClass.CanOverride (overrideType);
            }

        #endregion

        #region IECTypeDescriptor Members

        /// <summary>
        /// Creates a property value that can be used as a member of an array of this type
        /// </summary>
        public IECPropertyValue CreateArrayMember (IECArrayValue owningArray, int arrayIndex)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Writes out a debugging dump of this schema part.
        /// </summary>
        /// <param name="output">The output stream to write to.</param>
        /// <param name="linePrefix">The prefix text to put at the beginning of each line.</param>
        public void Dump (System.IO.TextWriter output, string linePrefix)
            {
            RealClass.Dump (output, linePrefix);
            }

        public string DisplayLabel
            {
            get { return RealClass.DisplayLabel; }
            set { throw new NotImplementedException (); }
            }


        /// <summary>
        /// The name of this property
        /// </summary>
        public string Name
            {
            get { return RealClass.Name; }
            set { throw new NotImplementedException (); }
            }

        /// <summary>
        /// Gets/Sets a flag indicating if the displaylabel is specifically defined, or just left to the
        /// property name
        /// </summary>
        public bool IsDisplayLabelDefined
            {
            get { return RealClass.IsDisplayLabelDefined; }
            }

        #endregion

        #region IECCustomAttributeContainer methods

        public void AddUniqueCustomAttributesToList(List<IECInstance> returnList)
            {
            throw new NotImplementedException();
            }
        public void AddUniquePrimaryCustomAttributesToList(List<IECInstance> returnList)
            {
            throw new NotImplementedException();
            }
        public IECCustomAttributeContainer[] GetBaseContainers()
            {
            throw new NotImplementedException();
            }
        public IECInstance GetCustomAttributes(IECClass classDefinition)
            {
            return RealClass.GetCustomAttributes(classDefinition);
            }
        public IECInstance GetCustomAttributes(string className)
            {
            return RealClass.GetCustomAttributes(className);
            }
        public IECInstance[] GetCustomAttributes()
            {
            return RealClass.GetCustomAttributes();
            }
        public IECInstance GetPrimaryCustomAttributes(IECClass classDefinition)
            {
            return RealClass.GetPrimaryCustomAttributes(classDefinition);
            }
        public IECInstance GetPrimaryCustomAttributes(string className)
            {
            return RealClass.GetPrimaryCustomAttributes(className);
            }
        public IECInstance[] GetPrimaryCustomAttributes()
            {
            return RealClass.GetPrimaryCustomAttributes();
            }
        public bool IsDefined(IECClass classDefinition)
            {
            return RealClass.IsDefined(classDefinition);
            }
        public bool IsDefined(string className)
            {
            return RealClass.IsDefined(className);
            }
        public bool IsPrimaryDefined(IECClass classDefinition)
            {
            return RealClass.IsPrimaryDefined(classDefinition);
            }
        public bool IsPrimaryDefined(string className)
            {
            return RealClass.IsPrimaryDefined(className);
            }
        public bool RemoveConsolidatedCustomAttribute(IECClass classDefinition)
            {
            throw new NotImplementedException();
            }
        public bool RemoveConsolidatedCustomAttribute(string className)
            {
            throw new NotImplementedException();
            }
        public bool RemoveCustomAttribute(IECClass classDefinition)
            {
            throw new NotImplementedException();
            }
        public bool RemoveCustomAttribute(string className)
            {
            throw new NotImplementedException();
            }
        public void SetConsolidatedCustomAttribute(IECInstance customAttributeInstance)
            {
            throw new NotImplementedException();
            }
        public void SetCustomAttribute(IECInstance customAttributeInstance)
            {
            throw new NotImplementedException();
            }
        public IECInstance GetLocalCustomAttributes(string customAttributeClassName)
            {
            return RealClass.GetLocalCustomAttributes(customAttributeClassName);
            }
        public IECInstance GetLocalCustomAttributes(IECClass customAttributeClass)
            {
            return RealClass.GetLocalCustomAttributes(customAttributeClass);
            }
        public IList<IECInstance> GetLocalCustomAttributes()
            {
            return RealClass.GetLocalCustomAttributes();
            }
        public IECInstance GetLocalPrimaryCustomAttributes(string customAttributeClassName)
            {
            return RealClass.GetLocalPrimaryCustomAttributes(customAttributeClassName);
            }
        public IECInstance GetLocalPrimaryCustomAttributes(IECClass customAttributeClass)
            {
            return RealClass.GetLocalPrimaryCustomAttributes(customAttributeClass);
            }
        public IList<IECInstance> GetLocalPrimaryCustomAttributes()
            {
            return RealClass.GetLocalPrimaryCustomAttributes();
            }
        public bool IsContainerSupplemented()
            {
            return RealClass.IsContainerSupplemented();
            }
        public bool RemoveSupplementedCustomAttribute(IECClass classDefinition)
            {
            throw new NotImplementedException();
            }
        public bool RemoveSupplementedCustomAttribute(string className)
            {
            throw new NotImplementedException();
            }
        public void SetSupplementedCustomAttribute(IECInstance customAttributeInstance)
            {
            throw new NotImplementedException();
            }
        public void UnsupplementContainer()
            {
            throw new NotImplementedException();
            }

        #endregion

        #region IECMetadata members

        public Collections.IReadAndRemoveNamedValues<object> ExtendedData
            {
            get { throw new NotImplementedException(); }
            }

        public Collections.IAddAndSetNamedValues<object> ExtendedDataValueSetter
            {
            get { throw new NotImplementedException(); }
            }

        #endregion

        #region IECLightweightType Members

        /// <summary>
        /// Gets the string form of the value from the lightweight object via the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <returns>The string version of the value</returns>
        public string GetStringValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            string              value;
            OptionEntryHandle   entryHandle;

            // The host fills the handle through the get delegate given to the constructor. There
            // is no null-value path here.
            m_valueDelegate (out entryHandle, instanceData, propertyData, arrayIndex, propVal);
            // Writes the integer and the bool text joined by a comma, for example 42 frozen gives
            // "42,True". SetStringValue parses this same form.
            value = entryHandle.IntValue.ToString() + "," + entryHandle.IsFrozen.ToString();

            return value;
            }

        /// <summary>
        /// Gets the native form of the value from the lightweight object via the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is keeping the state of the native value in propVal such as DateTime which remember its initial <see cref="DateTimeKind"/></param>
        /// <returns>The string version of the value</returns>
        public object GetNativeValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            OptionEntryHandle   entryHandle;

            m_valueDelegate (out entryHandle, instanceData, propertyData, arrayIndex, propVal);
            return entryHandle;
            }

        /// <summary>
        /// Sets the string form of a value on the lightweight object through the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <param name="value">String form of the value to be set.</param>
        public void SetStringValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
            {
            char[]              comma           = {','};
            // Expects the form written by GetStringValue, such as "42,True". The first part must
            // parse as an int or int.Parse throws. The input must contain a comma, or reading the
            // second part throws.
            string[]            entryIsFrozen   = value.Split (comma);
            int                 entryInt        = int.Parse (entryIsFrozen[0]);
            bool                entryBool;
            // bool.TryParse ignores case, so "true" and "True" both work. Any other text, such as
            // "yes", sets the flag to false instead of failing.
            if (! bool.TryParse (entryIsFrozen[1], out entryBool))
                entryBool = false;
            OptionEntryHandle     entryHandle     = new OptionEntryHandle (entryInt, entryBool);
            if (null == entryHandle)
                throw new Bentley.ECObjects.ECObjectsException.CantConvert ("string", Name);

            // Validation runs before the set delegate, so a value that fails validation never
            // reaches the host.
            propVal.Validate (entryHandle);
            m_setDelegate (instanceData, propertyData, arrayIndex, propVal, entryHandle);
            }

        /// <summary>
        /// Sets the int form of a value on the lightweight object through the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <param name="value">Int form of the value to be set.</param>
        public void SetIntValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
            {
            // The read-only check runs first, so a read-only property reports ReadOnly rather than
            // CantConvert. Ints are never accepted.
            if (null == m_setDelegate)
                throw new Bentley.ECObjects.ECObjectsException.ReadOnly (propVal);

            throw new Bentley.ECObjects.ECObjectsException.CantConvert ("int", Name);
            }

        /// <summary>
        /// Sets the double form of a value on the lightweight object through the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <param name="value">Double form of the value to be set.</param>
        public void SetDoubleValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
            {
            // Same order as SetIntValue: ReadOnly first, then CantConvert, because doubles are
            // never accepted.
            if (null == m_setDelegate)
                throw new Bentley.ECObjects.ECObjectsException.ReadOnly (propVal);

            throw new Bentley.ECObjects.ECObjectsException.CantConvert ("double", Name);
            }

        /// <summary>
        /// Sets the native form of a value on the lightweight object through the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is keeping the state of the native value in propVal such as DateTime which remember its initial <see cref="DateTimeKind"/></param>
        /// <param name="value">native form of the value to be set.</param>
        public void SetNativeValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
            {
            // With no set delegate the property is read-only, and every setter reports ReadOnly
            // before anything else.
            if (null == m_setDelegate)
                throw new Bentley.ECObjects.ECObjectsException.ReadOnly (propVal);

            // Validation sees the value exactly as given, before any provider is unwrapped.
            propVal.Validate (value);
            IOptionEntryHandleProvider    provider  = value as IOptionEntryHandleProvider;
            OptionEntryHandle             mwdbProp;

            // Accepts either an object that supplies a handle or a handle itself. Any other type
            // fails at the cast.
            if (null != provider)
                mwdbProp = provider.OptionEntryHandle;
            else
                mwdbProp = (OptionEntryHandle)value;

            m_setDelegate (instanceData, propertyData, arrayIndex, propVal, mwdbProp);
            }

         // Instance Delegates
        /// <summary>
        /// Gets the double form of the value from the lightweight object via the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <returns>The double version of the value</returns>
        public double GetDoubleValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            throw new NotImplementedException ();
            }
    
        /// <summary>
        /// Gets the int form of the value from the lightweight object via the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <returns>The int version of the value</returns>
        public int  GetIntValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Gets the XML string form of the value from the lightweight object via the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <returns>The XML string version of the value</returns>
        public string GetXmlStringValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// The delegate used for handling returning whether this property is readonly
        /// </summary>
        public ReadOnlyDelegate IsReadOnlyDelegate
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

        /// <summary>
        /// Sets the XML string form of a value on the lightweight object through the delegate.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <param name="value">XML string form of the value to be set.</param>
        public void SetXmlStringValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Gets double form of the value from the lightweight object only if the object does so quickly.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <param name="doubleValue"></param>
        /// <returns>False if obtaining the value would take an extended period of time, e.g. fetching from a database</returns>
        public bool TryGetDoubleValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out double doubleValue)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Gets int form of the value from the lightweight object only if the object does so quickly.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <param name="intValue"></param>
        /// <returns>False if obtaining the value would take an extended period of time, e.g. fetching from a database</returns>
        public bool TryGetIntValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out int intValue)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Gets the native form of the value from the lightweight object only if the object does so quickly.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is keeping the state of the native value in propVal such as DateTime which remember its initial <see cref="DateTimeKind"/></param>
        /// <param name="nativeValue"></param>
        /// <returns>False if obtaining the value would take an extended period of time, e.g. fetching from a database</returns>
        public bool TryGetNativeValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out object nativeValue)
            {
            // Always reports success, because the value comes straight from the get delegate.
            nativeValue = GetNativeValue (instanceData, propertyData, arrayIndex, propVal);
            return true;
            }

        /// <summary>
        /// Gets string form of the value from the lightweight object only if the object does so quickly.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <param name="stringValue"></param>
        /// <returns>False if obtaining the value would take an extended period of time, e.g. fetching from a database</returns>
        public bool TryGetStringValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out string stringValue)
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Gets xml string form of the value from the lightweight object only if the object does so quickly.
        /// </summary>
        /// <param name="instanceData">The instance data that contains this property.</param>
        /// <param name="propertyData">The data provided when the project class was initialized that contains information about the property.</param>
        /// <param name="arrayIndex">Index into array. -1 for non-arrays.</param>
        /// <param name="propVal">The instance value object that represents the propery value. This needs to be delegate ed down because it may be common logic
        ///     that is filling <paramref name="strValue"/></param>
        /// <param name="stringValue"></param>
        /// <returns>False if obtaining the value would take an extended period of time, e.g. fetching from a database</returns>
        public bool TryGetXmlStringValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out string stringValue)
            {
            throw new NotImplementedException ();
            }

        #endregion

        #region IECSetName Members
        
        /// <summary>
        /// Sets the name and display label of this property to new values.
        /// </summary>
        public void SetName (string newName, string newDisplayLabel, ChangeOptions options)
            {
            throw new NotImplementedException();
            }

        #endregion

        #region IECStructType Members

        public string CustomStructSerializerName
            {
            get { return RealClass.CustomStructSerializerName; }
            }

        public bool RequiresCustomStructSerializer
            {
            get { return RealClass.RequiresCustomStructSerializer; }
            }

        #endregion

        public string InvariantDescription
            {
            get
                {
                return "LightweightOptionStructType";
                }
            }
        public string InvariantDisplayLabel
            {
            get
                {
                return "AJF:Option Thingy";
                }
            }
        Type IGenericTypeProvider.GenericType
            {
            // Tells generic consumers that the native value of this type is an OptionEntryHandle.
            get { return typeof (OptionEntryHandle); }
            }

        public bool IsFinal
            {
            get
                {
                return true;
                }
            // Writes are ignored; the type always reports itself as final.
            set
            {
                
                }
            }

        public IECInstance GetCustomAttributes (string schemaName, string className)
            {
            return RealClass.GetCustomAttributes (schemaName, className);
            }
        public IECInstance GetLocalCustomAttributes (string schemaName, string customAttributeClassName)
            {
            return RealClass.GetLocalCustomAttributes (schemaName, customAttributeClassName);
            }
        public IECInstance GetLocalPrimaryCustomAttributes (string schemaName, string customAttributeClassName)
            {
            return RealClass.GetLocalPrimaryCustomAttributes (schemaName, customAttributeClassName);
            }
        public IECInstance GetPrimaryCustomAttributes (string schemaName, string className)
            {
            return RealClass.GetPrimaryCustomAttributes (schemaName, className);
            }
        public bool IsDefined (string schemaName, string className)
            {
            return RealClass.IsDefined (schemaName, className);
            }
        public bool IsPrimaryDefined (string schemaName, string className)
            {
            return RealClass.IsPrimaryDefined (schemaName, className);
            }
        public bool RemoveCustomAttribute (string schemaName, string className)
            {
            throw new NotImplementedException ();
            }
        public bool RemoveSupplementedCustomAttribute (string schemaName, string className)
            {
            throw new NotImplementedException ();
            }

        Bentley.ECObjects.Lightweight.LWIsNullReturnValue 
        IHandleStructMemberDelegates.HandleIsNull 
            (
            object instanceData, 
            object propertyData, 
            int arrayIndex, 
            IECPropertyValue propVal
            )
            {
            // With no null delegate, the default LWIsNullReturnValue is returned.
            return (null == IsNullDelegate) ? default (LWIsNullReturnValue) : IsNullDelegate (instanceData,  propertyData, arrayIndex,  propVal);
            }

        bool IHandleStructMemberDelegates.HandleIsReadOnly
            (
            object instanceData, 
            object propertyData, 
            int arrayIndex, 
            IECPropertyValue propVal
            )
            {
            // With no read-only delegate, the value is writable.
            return (null == IsReadOnlyDelegate) ? false : IsReadOnlyDelegate (instanceData, propertyData, arrayIndex, propVal);
            }
        }
}
