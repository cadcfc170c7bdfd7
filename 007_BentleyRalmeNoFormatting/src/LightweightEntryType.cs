using Bentley.RalmeNo.Objects;
using Bentley.Collections;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using static Bentley.ECObjects.UI.ECPropertyPane;
using Bentley.GeometryNET;
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics.Contracts;
using System.Drawing.Design;
using System.Globalization;
using System.IO;

namespace Bentley.RalmeNo.Formatting
{
    public class LightweightEntryType<TEntry> : LightweightPrimitiveType, IGenericTypeProvider, IECClassSubstitute,
                        IECTypeToHeavyweight, IFormatFlagsProviderType, IEntryProviderType
        where TEntry : class, IComparable, IValueProvider
    {
        private LightweightClass m_realClass; // null until RealClass is first read
        private ValueDelegate m_valueDelegate; // Non null because the entry is the only important part
        private SetDelegate m_setDelegate; // null when the value is read only
        private static Type s_converterType = null;
        private static PropertyExtendedType s_propertyExtendedType;
        private static String s_nonStandardTypeName = "";
        private static bool s_isAngleType = false;

        private Type m_valueProviderType;

        public LightweightEntryType(ValueDelegate getDelegate, SetDelegate setDelegate)
            : base(ValueProviderAttribute.GetEntryTypeName(typeof(TEntry)))
        {
            // Assert that TEntry is valid
            m_valueProviderType = ValueProviderAttribute.GetValueProviderType(typeof(TEntry));
            if (null == m_valueProviderType)
            {
                throw new Exception(typeof(TEntry).FullName + " does not have a ValueProviderAttribute.");
            }

            if ((false == m_valueProviderType.Namespace.StartsWith("System")) && (m_valueProviderType != typeof(DPoint3d)))
            {
                throw new Exception(typeof(TEntry).FullName + " is a ValueProvider for a Non PrimitiveType.");
            }

            m_valueDelegate = getDelegate;
            m_setDelegate = setDelegate;
        }

        public IECType GetHeavyweight()
        {
            ValueProviderAttribute.GetValueProviderType(typeof(TEntry));

            return ((ModelLightweightSchema)this.RealClass.Schema).GetHeavyweightClass(this.RealClass.Name);
        }

        public LightweightClass RealClass
        {
            get
            {
                if (null == m_realClass)
                {
                    m_realClass = EntryClassAttribute.GetClass(typeof(TEntry)) as LightweightClass;
                }
                return m_realClass;
            }
        }

        internal static EntryStringConverter<TEntry> Converter
        {
            get
            {
                return Activator.CreateInstance(s_converterType) as EntryStringConverter<TEntry>;
            }
        }

        /// <summary>
        /// This method can only be called once. It is set here forever.
        /// </summary>
        /// <param name="entryTypeConverter"></param>
        public static void RegisterEntryTypeConverter(Type entryTypeConverter, PropertyExtendedType propertyExtendedType, string nonStandardTypeName = "")
        {
            // Don't let the same entry type be registered to two different converters
            if (s_converterType != null)
            {
                throw new Exception("The converter is already registered");
            }

            s_converterType = entryTypeConverter;
            s_propertyExtendedType = propertyExtendedType;
            s_nonStandardTypeName = nonStandardTypeName;

            // Make sure they used the right constructor with the right types
            Activator.CreateInstance(s_converterType);
            if (s_converterType == null)
            {
                throw new Exception("The type is not compatible");
            }
            if (s_converterType.GetCustomAttributes(typeof(AngleTypeConverterAttribute), true).Length != 0)
            {
                s_isAngleType = true;
            }

            TypeDescriptor.AddAttributes(typeof(EntryHandle<TEntry>), new TypeConverterAttribute(typeof(Bentley.RalmeNo.Formatting.ECEntryTypeConverter<TEntry>)));
            LightweightEntryStructType<TEntry>.RegisterEntryTypeConverter(entryTypeConverter);
        }

        /// <summary>
        /// The Converter will always be registered or the inherit types won't work so this needs to use the right converter
        /// </summary>
        /// <returns></returns>
        private static TypeConverter GetConverter()
        {
            // check the converter in the external library
            if (!String.IsNullOrEmpty(s_nonStandardTypeName))
            {
                Type converterType = ECObjects.ECObjects.ExtendedTypeHelper.LocateTypeConverter(s_nonStandardTypeName, false);
                if (null != converterType)
                {
                    return converterType.InvokeMember(null, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.CreateInstance, null, null, null) as TypeConverter;
                }
            }

            // Automatically handle TypeConverters
            if (IsTypeConverterHandled)
            {
                return TypeDescriptor.GetConverter(typeof(EntryHandle<TEntry>));
            }
            else
            {
                return TypeDescriptor.GetConverter(typeof(TEntry));
            }
        }

        private static Type GetConverterType()
        {
            // check the converter in the external library
            if (!String.IsNullOrEmpty(s_nonStandardTypeName))
            {
                Type converterType = ECObjects.ECObjects.ExtendedTypeHelper.LocateTypeConverter(s_nonStandardTypeName, false);
                if (null != converterType)
                {
                    return converterType;
                }
            }

            // Automatically handle TypeConverters
            TypeConverter converter;
            if (IsTypeConverterHandled)
            {
                converter = TypeDescriptor.GetConverter(typeof(EntryHandle<TEntry>));
            }
            else
            {
                converter = TypeDescriptor.GetConverter(typeof(TEntry));
            }
            if (converter != null)
            {
                return converter.GetType();
            }
            else
            {
                return null;
            }
        }

        private static bool IsTypeConverterHandled { get { return s_converterType != null; } }

        private static XmlSerializerAttribute GetXmlSerializer()
        {
            return XmlSerializerAttribute.GetXmlSerializer(typeof(TEntry));
        }

        public static IECInstance GetExtendedType()
        {
            if (s_propertyExtendedType != PropertyExtendedType.NotSpecial)
            {
                return ECHelper.GetExtendedTypeForPropertyExtendedType(s_propertyExtendedType);
            }

            IECInstance extendedType;
            if (string.IsNullOrEmpty(s_nonStandardTypeName))
            {
                extendedType = ECPropertyPane.CreateExtendedType(typeof(TEntry).ToString());
            }
            else
            {
                extendedType = ECPropertyPane.CreateExtendedType(s_nonStandardTypeName);
            }
            if (s_isAngleType)
            {
                FormatAsAngleAccessor.SetIn(extendedType, true);
            }
            Type converterType = GetConverterType();
            if (converterType == null)
            {
                throw new Exception(string.Format("No Converter Registered for {0}", typeof(TEntry).ToString()));
            }
            extendedType.SetExtendedTypeTypeConverter(converterType);
            object editor = TypeDescriptor.GetEditor(typeof(TEntry), typeof(UITypeEditor));
            if (editor != null)
            {
                extendedType.SetExtendedTypeWinFormUIEditor(editor.GetType());
            }

            return extendedType;
        }

        #region LightweightPrimitiveType

        /// <summary>
        /// Creates a Freezable Value container for an array member
        /// </summary>
        /// <param name="property"></param>
        /// <param name="container"></param>
        /// <returns></returns>
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            IECLightweightContainer lwContainer = container as IECLightweightContainer;
            if (null != lwContainer)
            {
                return new LightweightFreezableValue(lwContainer, (LightweightProperty)property, -1);
            }

            // Validate and create the correctly typed IECPropertyValue, more or less from Scratch. Sort ordered by likelyhood of type.
            if (NativeCLRType == typeof(double))
                return new ECDoubleValue(property, container, -1);
            else if (NativeCLRType == typeof(int))
                return new ECIntegerValue(property, container, -1);
            else if (NativeCLRType == typeof(bool))
                return new ECBooleanValue(property, container, -1);
            else if (NativeCLRType == typeof(string))
                return new ECStringValue(property, container, -1);
            else if (NativeCLRType == typeof(long))
                return new ECLongValue(property, container, -1);
            else if (NativeCLRType == typeof(DPoint3d))
                return new ECDPoint3dValue(property, container, -1);
            else if (NativeCLRType == typeof(DPoint2d))
                return new ECDPoint2dValue(property, container, -1);
            else if (NativeCLRType == typeof(DateTime))
                return new ECDateTimeValue(property, container, -1);

            throw new NotImplementedException();
        }

        /// <summary>
        /// NativeCLRType = typeof(the ValueProvider)
        /// 
        /// This will allow the client to interact with the ECValue as native System type instead of
        /// the code provided implementations 
        /// </summary>
        public override System.Type NativeCLRType { get { return m_valueProviderType; } }

        public override string GetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            XmlSerializerAttribute xmlSerializer = GetXmlSerializer();
            if (xmlSerializer != null)
            {
                TEntry entry;
                m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
                return xmlSerializer.Serializer.Serialize(entry);
            }

            throw new ECObjectsException.CantConvert("Struct", "XmlString");
        }

        public override void SetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            XmlSerializerAttribute xmlSerializer = GetXmlSerializer();
            if (xmlSerializer != null)
            {
                // if the entry is stored in the IECProperty value just return that, otherwise get the new one
                object entry = null;
                EntryHandle<TEntry> entryHandle = propVal.NativeValue as EntryHandle<TEntry>;
                if (entryHandle != null)
                {
                    entry = entryHandle.Entry;
                }
                else
                {
                    entry = propVal.NativeValue;
                }

                m_setDelegate(instanceData, propertyData, arrayIndex, propVal, (TEntry)xmlSerializer.Serializer.Deserialize(entry, value));
                return;
            }

            throw new ECObjectsException.CantConvert("XmlString", "Struct");
        }

        public override string GetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            TEntry entry;
            bool isHandled = IsTypeConverterHandled;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
            TypeConverter converter = GetConverter(); // Converter is not saved in ECPropertyValue and may not return NULL.

            if (converter == null || !converter.CanConvertTo(typeof(String)))
            {
                return entry.ToString();
            }

            ECCustomFormatTypeConverter customConverter = converter as ECCustomFormatTypeConverter;
            if (customConverter != null)
            {
                return customConverter.ConvertToString(propVal, null, 0, CultureInfo.CurrentCulture, isHandled ? new EntryHandle<TEntry>(entry) : entry);
            }
            else
            {
                return converter.ConvertToString(isHandled ? new EntryHandle<TEntry>(entry) : entry);
            }
        }

        public override object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            TEntry entry;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);

            return entry?.ValueAsObject;
        }

        public override void SetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            if (m_setDelegate == null)
            {
                throw new ECObjectsException.ReadOnly(propVal);
            }

            bool isHandled = IsTypeConverterHandled;
            TypeConverter converter = GetConverter();
            object converted = null;
            if (converter != null)
            {
                ECCustomFormatTypeConverter customConverter = converter as ECCustomFormatTypeConverter;
                if (customConverter != null)
                {
                    if (customConverter.CanConvertFromString(propVal, null, 0))
                    {
                        converted = customConverter.ConvertFromString(propVal, null, 0, CultureInfo.CurrentCulture, value);
                    }
                }
                else
                {
                    if (converter.CanConvertFrom(typeof(String)))
                    {
                        converted = converter.ConvertFromString(value);
                    }
                }
            }
            if (converted == null)
            {
                throw new ECObjectsException.CantConvert("string", Name);
            }
            else
            {
                propVal.Validate(converted);
                TEntry entry = default(TEntry);
                if (isHandled)
                {
                    entry = ((EntryHandle<TEntry>)converted).Entry;
                }
                else
                {
                    entry = (TEntry)converted;
                }
                m_setDelegate(instanceData, propertyData, arrayIndex, propVal, entry);
            }
        }

        public override void SetIntValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            if (m_setDelegate == null)
            {
                throw new ECObjectsException.ReadOnly(propVal);
            }
            throw new ECObjectsException.CantConvert("int", Name);
        }

        public override double GetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            TEntry entry;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
#if DEBUG
            // Checks for IValueProvider<double> this should not be needed due to check in CreateValue()
            if (!this.NativeCLRType.Equals(typeof(double)))
                throw new ECObjectsException.CantConvert(this.NativeCLRType.ToString(), "typeof(double)");
#endif
            IValueProvider<double> provider = entry as IValueProvider<double>;
            if (provider != null)
            {
                return provider.Value;
            }
            throw new ECObjectsException.CantConvert("Struct", "double");
        }

        public override void SetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            if (m_setDelegate == null)
            {
                throw new ECObjectsException.ReadOnly(propVal);
            }
            throw new ECObjectsException.CantConvert("double", Name);
        }


        public override void SetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
        {
            if (m_setDelegate == null)
            {
                throw new ECObjectsException.ReadOnly(propVal);
            }

            // This is used by smart feature definitions
            // It is never actually called by XMLs
            if (value == VariesEntryHolder.Get)
            {
                // handled by empty
            }
            else
            {
                TEntry entry;
                m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
                DelayedEntryHolder<TEntry> delayed = value as DelayedEntryHolder<TEntry>;
                if (delayed != null)
                {
                    bool set = LightweightEntryType<TEntry>.Converter.SetFromString(entry, CultureInfo.CurrentUICulture, propVal, delayed.StringValue);
                    EntryHandle<TEntry> h = new EntryHandle<TEntry>(entry);
                    if (set)
                    {
                        entry = h.Entry;
                    }
                    else
                    {
                        return;
                    }
                }
                else if (value is TEntry)
                {
                    entry = (TEntry)value;
                }
                else
                {
                    if ((null != s_converterType))
                    {
                        EntryStringConverter<TEntry> converter = Activator.CreateInstance(s_converterType) as EntryStringConverter<TEntry>;
                        converter.AssignValueToEntry(propVal, entry, value);
                        // after the above line entry will have the new value
                    }
                    else
                    {
                        entry.ValueAsObject = value;
                    }
                }
                m_setDelegate(instanceData, propertyData, arrayIndex, propVal, entry);
            }
        }

        /// <summary>
        /// Gets the integer value associated with this value.
        /// </summary>
        /// <returns>The integer value if available.</returns>
        public override int GetIntValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            throw new ECObjectsException.CantConvert("Struct", "Int");
        }

        public override bool TryGetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out double doubleValue)
        {
            TEntry entry;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
            IValueProvider<double> provider = entry as IValueProvider<double>;
            if (provider != null)
            {
                // The angle is the only type that does not follow the default impls
                if (s_propertyExtendedType == PropertyExtendedType.Angle)
                {
                    // Special for angles set in meters but passed in as UORs
                    double uorsPerMeter = FormatSettingsConstants.GetUorPerMeter(Session.Instance.ActiveModel);
                    doubleValue = provider.Value * uorsPerMeter;
                }
                else
                {
                    doubleValue = provider.Value;
                }
                return true;
            }
            doubleValue = 0.0;
            return false;
        }

        public override bool TryGetIntValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out int intValue)
        {
            // Compiler doesn't like the call to GetIntValue, so just duplicate the error.
            intValue = 0;
            return false;
        }

        public override bool TryGetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out object nativeValue)
        {
            nativeValue = GetNativeValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        public override bool TryGetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out string stringValue)
        {
            try
            {
                if (!IsNull(instanceData, propertyData, arrayIndex, propVal))
                {
                    stringValue = GetStringValue(instanceData, propertyData, arrayIndex, propVal);
                    return true;
                }
            }
            catch
            {
            }

            stringValue = null;
            return false;
        }

        public override bool TryGetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out string stringValue)
        {
            // Just delegate. There is not an easy way to detect what the value is.
            stringValue = GetXmlStringValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        #endregion

        #region IGenericTypeProvider Members

        System.Type IGenericTypeProvider.GenericType
        {
            get { return typeof(TEntry); }
        }

        #endregion

        #region IECClass Members

        public void Add([DisallowNull] IECProperty property)
        {
            throw new NotImplementedException();
        }

        public void AddBaseClass([DisallowNull] IECClass baseClass)
        {
            throw new NotImplementedException();
        }

        public IECClass[] BaseClasses
        {
            get { return RealClass.BaseClasses; }
        }

        public void Clear()
        {
            throw new NotImplementedException();
        }

        public IECInstance CreateInstance(int initialPropertyValueCount)
        {
            throw new NotImplementedException();
        }

        public IECInstance CreateInstance()
        {
            throw new NotImplementedException();
        }

        public IECProperty FindLocalProperty([DisallowNull] string propertyName)
        {
            return RealClass.FindLocalProperty(propertyName);
        }

        public IEnumerator<IECProperty> GetEnumerator(bool includeBaseClassProperties)
        {
            return RealClass.GetEnumerator(includeBaseClassProperties);
        }

        public bool HasBaseClasses
        {
            get { return RealClass.HasBaseClasses; }
        }

        public bool Is(IECClass testClass)
        {
            return RealClass.Is(testClass);
        }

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

        public bool IsStruct
        {
            get { return true; }
            set { throw new NotImplementedException(); }
        }

        public void Remove(string propertyName)
        {
            throw new NotImplementedException();
        }

        public void RemoveBaseClass(IECClass baseClass)
        {
            throw new NotImplementedException();
        }

        public IECSchema Schema
        {
            get { return RealClass.Schema; }
        }

        public bool TraverseBaseClasses(TraverseBaseClassesDelegate traverseMethod, bool recursive, object arg)
        {
            return RealClass.TraverseBaseClasses(traverseMethod, recursive, arg);
        }

        public IECProperty this[string propertyName]
        {
            get { return RealClass[propertyName]; }
        }

        public bool AddDerivedClass([DisallowNull][AllowNull] IECClass derivedClass)
        {
            throw new NotImplementedException();
        }

        public void ClassChanged(ClassChangeInfo changeInfo)
        {
            throw new NotImplementedException();
        }

        public IEnumerable<IECClass> DerivedClasses
        {
            get { return RealClass.DerivedClasses; }
        }

        public bool HasDerivedClasses
        {
            get { return RealClass.HasDerivedClasses; }
        }

        public IEnumerable<IECProperty> Properties(bool includeBaseClassProperties)
        {
            return RealClass.Properties(includeBaseClassProperties);
        }

        public void Remove(string propertyName, ChangeOptions options)
        {
            throw new NotImplementedException();
        }

        public void RemoveBaseClass(IECClass baseClass, ChangeOptions options)
        {
            throw new NotImplementedException();
        }

        public bool RemoveDerivedClass([DisallowNull] IECClass derivedClass, ChangeOptions options)
        {
            throw new NotImplementedException();
        }

        public bool TraverseDerivedClasses(TraverseDerivedClassesDelegate traverseMethod, bool recursive, object arg)
        {
            return RealClass.TraverseDerivedClasses(traverseMethod, recursive, arg);
        }

        public IEnumerator<IECProperty> GetEnumerator()
        {
            return RealClass.GetEnumerator();
        }

        public string Description
        {
            get
            {
                return RealClass.Description;
            }
            [param: DisallowNull]
            set
            {
                throw new NotImplementedException();
            }
        }

        #endregion

        #region IECType

        public override bool CanOverride(IECType overrideType)
        {
            return RealClass.CanOverride(overrideType);
        }

        #endregion

        #region IECValueFactory
        public override IECPropertyValue CreateArrayMember(IECArrayValue owningArray, int arrayIndex)
        {
            IECLightweightContainer lwContainer = owningArray as IECLightweightContainer;
            if (null != lwContainer)
            {
                return new LightweightFreezableValue(lwContainer, (LightweightProperty)owningArray.Property, arrayIndex);
            }

            if (NativeCLRType == typeof(double))
                return new ECDoubleValue(owningArray.Property, owningArray, arrayIndex);
            else if (NativeCLRType == typeof(int))
                return new ECIntegerValue(owningArray.Property, owningArray, arrayIndex);
            else if (NativeCLRType == typeof(bool))
                return new ECBooleanValue(owningArray.Property, owningArray, arrayIndex);
            else if (NativeCLRType == typeof(string))
                return new ECStringValue(owningArray.Property, owningArray, arrayIndex);
            else if (NativeCLRType == typeof(long))
                return new ECLongValue(owningArray.Property, owningArray, arrayIndex);
            else if (NativeCLRType == typeof(DPoint3d))
                return new ECDPoint3dValue(owningArray.Property, owningArray, arrayIndex);
            else if (NativeCLRType == typeof(DPoint2d))
                return new ECDPoint2dValue(owningArray.Property, owningArray, arrayIndex);
            else if (NativeCLRType == typeof(DateTime))
                return new ECDateTimeValue(owningArray.Property, owningArray, arrayIndex);

            throw new NotImplementedException();
        }
        #endregion

        public override void Dump(TextWriter output, string linePrefix)
        {
            RealClass.Dump(output, linePrefix);
        }

        public override string DisplayLabel
        {
            get
            {
                return RealClass.DisplayLabel;
            }
            [param: DisallowNull]
            set
            {
                throw new NotImplementedException();
            }
        }

        public override bool IsDisplayLabelDefined
        {
            get
            {
                return RealClass.IsDisplayLabelDefined;
            }
        }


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

        public IECInstance GetCustomAttributes([DisallowNull] IECClass classDefinition)
        {
            return RealClass.GetCustomAttributes(classDefinition);
        }

        public IECInstance GetCustomAttributes([DisallowNull] string className)
        {
            return RealClass.GetCustomAttributes(className);
        }

        public IECInstance[] GetCustomAttributes()
        {
            return RealClass.GetCustomAttributes();
        }

        public IECInstance GetPrimaryCustomAttributes([DisallowNull] IECClass classDefinition)
        {
            return RealClass.GetPrimaryCustomAttributes(classDefinition);
        }

        public IECInstance GetPrimaryCustomAttributes([DisallowNull] string className)
        {
            return RealClass.GetPrimaryCustomAttributes(className);
        }

        public IECInstance[] GetPrimaryCustomAttributes()
        {
            return RealClass.GetPrimaryCustomAttributes();
        }

        public bool IsDefined([DisallowNull] IECClass classDefinition)
        {
            return RealClass.IsDefined(classDefinition);
        }

        public bool IsDefined([DisallowNull] string className)
        {
            return RealClass.IsDefined(className);
        }

        public bool IsPrimaryDefined([DisallowNull] IECClass classDefinition)
        {
            return RealClass.IsPrimaryDefined(classDefinition);
        }

        public bool IsPrimaryDefined([DisallowNull] string className)
        {
            return RealClass.IsPrimaryDefined(className);
        }

        public bool RemoveConsolidatedCustomAttribute([DisallowNull] IECClass classDefinition)
        {
            throw new NotImplementedException();
        }

        public bool RemoveConsolidatedCustomAttribute([DisallowNull] string className)
        {
            throw new NotImplementedException();
        }

        public bool RemoveCustomAttribute([DisallowNull] IECClass classDefinition)
        {
            throw new NotImplementedException();
        }

        public bool RemoveCustomAttribute([DisallowNull] string className)
        {
            throw new NotImplementedException();
        }

        public void SetConsolidatedCustomAttribute([DisallowNull] IECInstance customAttributeInstance)
        {
            throw new NotImplementedException();
        }

        public void SetCustomAttribute([DisallowNull] IECInstance customAttributeInstance)
        {
            throw new NotImplementedException();
        }

        public IECInstance GetLocalCustomAttributes([DisallowNull] string customAttributeClassName)
        {
            return RealClass.GetLocalCustomAttributes(customAttributeClassName);
        }

        public IECInstance GetLocalCustomAttributes([DisallowNull] IECClass customAttributeClass)
        {
            return RealClass.GetLocalCustomAttributes(customAttributeClass);
        }

        public IList<IECInstance> GetLocalCustomAttributes()
        {
            return RealClass.GetLocalCustomAttributes();
        }

        public IECInstance GetLocalPrimaryCustomAttributes([DisallowNull] string customAttributeClassName)
        {
            return RealClass.GetLocalPrimaryCustomAttributes(customAttributeClassName);
        }

        public IECInstance GetLocalPrimaryCustomAttributes([DisallowNull] IECClass customAttributeClass)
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

        public bool RemoveSupplementedCustomAttribute([DisallowNull] IECClass classDefinition)
        {
            throw new NotImplementedException();
        }

        public bool RemoveSupplementedCustomAttribute([DisallowNull] string className)
        {
            throw new NotImplementedException();
        }

        public void SetSupplementedCustomAttribute([DisallowNull] IECInstance customAttributeInstance)
        {
            throw new NotImplementedException();
        }

        public void UnsupplementContainer()
        {
            throw new NotImplementedException();
        }


        public IReadAndRemoveNamedValues<object> ExtendedData
        {
            get { throw new NotImplementedException(); }
        }

        public IAddAndSetNamedValues<object> ExtendedDataValueSetter
        {
            get { throw new NotImplementedException(); }
        }

        #region IECClassB & IECCustomAttributeContainerB Members

        public void SetName(string newName, string newDisplayLabel, ChangeOptions options)
        {
            throw new NotImplementedException();
        }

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
            get { return "LightweightEntryType<" + typeof(TEntry).Name + ">"; }
        }

        public string InvariantDisplayLabel
        {
            get { return "XQZ:LightweightEntryType Thingy"; }
        }

        #region IECClassSubstitute Members

        public bool IsFinal
        {
            get { return RealClass.IsFinal; }
            set { } // ignored
        }

        #endregion

        #region IFormatFlagsProviderType Members

        int IFormatFlagsProviderType.GetFormatFlags(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            TEntry entry;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
            IFormatFlagsProvider provider = entry as IFormatFlagsProvider;
            if (provider != null)
            {
                return provider.FormatFlags;
            }

            return -1;
        }

        void IFormatFlagsProviderType.SetFormatFlags(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int flags)
        {
            TEntry entry;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
            IFormatFlagsProvider provider = entry as IFormatFlagsProvider;
            if (provider != null)
            {
                provider.FormatFlags = flags;
            }
        }

        #endregion

        #region IECCustomAttributeContainer Members


        public IECInstance GetCustomAttributes(string schemaName, string className)
        {
            return RealClass.GetCustomAttributes(schemaName, className);
        }


        public IECInstance GetLocalCustomAttributes(string schemaName, string customAttributeClassName)
        {
            return RealClass.GetLocalCustomAttributes(schemaName, customAttributeClassName);
        }

        public IECInstance GetLocalPrimaryCustomAttributes(string schemaName, string customAttributeClassName)
        {
            return RealClass.GetLocalPrimaryCustomAttributes(schemaName, customAttributeClassName);
        }

        public IECInstance GetPrimaryCustomAttributes(string schemaName, string className)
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

        #endregion

        #region IEntryProviderType Members
        object IEntryProviderType.GetEntry(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            TEntry entry;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
            return entry;
        }

        void IEntryProviderType.SetEntry(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
        {
            if (m_setDelegate == null)
            {
                throw new ECObjectsException.ReadOnly(propVal);
            }
            if (value == VariesEntryHolder.Get)
            {
                // handled by empty
            }
            else
            {
                propVal.Validate(value);
                TEntry entry = (TEntry)value;
                m_setDelegate(instanceData, propertyData, arrayIndex, propVal, entry);
            }
        }
        #endregion

        // A TypeConverter for string values of entries (TypeConverter)
        [SuppressMessage("Maintainability", "CA1501:AvoidExcessiveInheritance", Justification = "This type converter has similar implementation compared to Unit3UITypeEditor.")]
        private class ECEntryTypeConverter : BaseECTypeConverter
        {
            EntryStringConverter<TEntry> m_converter = null;

            public ECEntryTypeConverter()
                : base()
            {
                // this is the static converter that was registered based on the type
                // This object caches it so it doesn't have to look it up again and again
                m_converter = LightweightEntryType<TEntry>.Converter;
            }

            public override string ConvertToString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, System.Globalization.CultureInfo culture, object value)
            {
                if (value == null)
                {
                    return String.Empty;
                }
                if (value.GetType() == typeof(String))
                {
                    return (string)value;
                }
                else
                { // EntryHandle<TEntry>
                    EntryHandle<TEntry> entryHandle = (EntryHandle<TEntry>)value;
                    return m_converter.ConvertToString(culture, propVal, entryHandle.Entry);
                }
            }

            public override object ConvertFromString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, System.Globalization.CultureInfo culture, [AllowNull] string value)
            {
                if (propVal == null)
                {
                    throw new ArgumentNullException("propVal");
                }

                EntryHandle<TEntry> entryHandle = propVal.NativeValue as EntryHandle<TEntry>;

                bool changed = m_converter.SetFromString(entryHandle.Entry, culture, propVal, value);
                EntryHandle<TEntry> newEntryHandle = new EntryHandle<TEntry>(entryHandle.Entry);
                if (changed)
                {
                    newEntryHandle.IsDifferentFlag = !entryHandle.IsDifferentFlag;
                }
                return newEntryHandle;
            }

            /// <summary>
            /// Gets the Entry efficiently by checking that the property's type
            /// is exactly a LightweightEntryType.
            /// </summary>
            /// <param name="propValue">The smart feature property value.</param>
            /// <returns></returns>
            public static TEntry GetEntry(IECPropertyValue propValue)
            {
                if (propValue.Property.Type.GetType() != typeof(LightweightEntryType<TEntry>))
                {
                    throw new ArgumentOutOfRangeException();
                }

                return (propValue.NativeValue as EntryHandle<TEntry>).Entry;
            }
        }

        public delegate void ValueDelegate(out TEntry entry, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue);
        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue, TEntry value);

    }
}
