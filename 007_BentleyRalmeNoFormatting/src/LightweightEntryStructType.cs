/*
 * Presents an entry type TEntry to ECObjects as a lightweight struct type, so entries can be read
 * and written as EC property values. Each value access goes through two delegates given to the
 * constructor: a getter that returns the entry through an out parameter, and a setter; string,
 * XML, native and double access are built on top of them with a TypeConverter, an
 * XmlSerializerAttribute or IValueProvider<double>. A converter type registered once per closed
 * TEntry switches the native form from the bare entry to an EntryHandle wrapper, attaches the
 * handle's TypeDescriptor converter, and can mark the type as angle-formatted. Registration should
 * therefore precede any value access or extended-type creation, because GetConverter,
 * NativeCLRType and the unwrapping logic all read that static state. Class metadata such as name,
 * schema, base classes and custom attributes comes from a LightweightClass that is resolved lazily
 * from TEntry and then forwarded.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using System.Collections;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects;
using Bentley.ECObjects.UI;
using Bentley.Collections;
using System.ComponentModel;
using Bentley.ECObjects.Persistence.Common;
using System.Xml;
using Bentley.RalmeNo.Objects.Data;
using static Bentley.ECObjects.ECObjectsException;
using Bentley.ECObjects.Bridge;

using Bentley.RalmeNo.Objects;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Provide LightwieghtStruct implementation of the entry type.
    /// </summary>
    /// <typeparam name="TEntry">Type of the entry</typeparam>
    public class LightweightEntryStructType<TEntry> : IECClass, IECStructType, IECLightweightType, IGenericTypeProvider,
        IECClassSubstitute, IECTypeToHeavyweight, IECClassNullDelegate
        where TEntry : class, IComparable, IValueProvider
    {
        #region Nested Type - ECEntryTypeConverter
        /// <summary>
        /// Provide Type Convert for LightweightEntryStruct.
        /// </summary>
        private class ECEntryTypeConverter : BaseECTypeConverter
        {
            #region Fields

            /// <summary>
            /// Type converter wrapped in this instance.
            /// </summary>
            private EntryStringConverter<TEntry> m_converter;
            #endregion

            #region Constructors

            /// <summary>
            /// Default constructor.
            /// </summary>
            public ECEntryTypeConverter()
            {
                // The Converter property builds a new converter from the registered static type,
                // so this nested converter can only be constructed after
                // RegisterEntryTypeConverter; with nothing registered, Activator.CreateInstance
                // receives a null type and throws ArgumentNullException.
                m_converter = LightweightEntryType<TEntry>.Converter;
            }
            #endregion

            #region Public

            #region Base Class Overrides

            /// <inheritdoc />
            public override string ConvertToString(IECPropertyValue propVal,
                                    ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex,
                                    System.Globalization.CultureInfo culture, object value)
            {
                // A null value formats as the empty string instead of throwing, so an unset
                // property shows as blank text.
                if (value == null)
                {
                    return string.Empty;
                }
                // A value that is already a string is returned unchanged and never reaches the
                // entry converter.
                if (value.GetType() == typeof(System.String))
                {
                    return (string)value;
                }
                //Requirement for using a custom converter, the value has to be in a wrapper object otherwise who knows
                //what type it will get converted into?
                EntryHandle<TEntry> dataHandle = (EntryHandle<TEntry>)value;
                // The cast above throws InvalidCastException for any value that is not null, not a
                // string and not an EntryHandle; the unwrapped entry is formatted by the
                // registered converter together with the property value and culture.
                return m_converter.ConvertToString(culture, propVal, dataHandle.Entry);
            }

            /// <inheritdoc />
            public override object ConvertFromString(IECPropertyValue propVal,
                                        ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex,
                                        System.Globalization.CultureInfo culture, string value)
            {
                // propVal is required because the string is applied to the entry it currently
                // holds rather than to a new entry.
                if (propVal == null)
                {
                    throw new ArgumentNullException("propVal");
                }
                // NativeValue must hold an EntryHandle; otherwise dataHandle is null and the next
                // line throws NullReferenceException.
                EntryHandle<TEntry> dataHandle = propVal.NativeValue as EntryHandle<TEntry>;
                // SetFromString changes the stored entry in place and reports whether anything
                // changed, so the entry object is already updated before any new value is
                // returned.
                bool changed = m_converter.SetFromString(dataHandle.Entry, culture, propVal, value);
                // The result is a new handle around the same, already changed entry object, so the
                // caller gets a distinct value object while the entry instance stays shared.
                EntryHandle<TEntry> ret = new EntryHandle<TEntry>(dataHandle.Entry);
                if (changed)
                {
                    // On a change the flag is set opposite to the stored handle's flag, for
                    // example stored false gives returned true, so the two handles differ even
                    // though they wrap the same entry; without a change the new handle keeps its
                    // constructor's flag.
                    ret.IsDifferentFlag = !dataHandle.IsDifferentFlag;
                }
                return ret;
            }
            #endregion

            #region Methods

            /// <summary>
            /// Helper method to get the stored Data from the property value.
            /// </summary>
            /// <param name="propValue">Datafrom whcih to retrieve the object.</param>
            /// <returns>Data object</returns>
            public static TEntry GetEntry(IECPropertyValue propValue)
            {
                // The exact runtime type must match, so a property typed by a derived class or by
                // another TEntry instantiation is rejected with ArgumentOutOfRangeException.
                if (propValue.Property.Type.GetType() != typeof(LightweightEntryStructType<TEntry>))
                {
                    throw new ArgumentOutOfRangeException();
                }
                // Requires NativeValue to be an EntryHandle, which holds only after a converter
                // has been registered for this TEntry.
                return (propValue.NativeValue as EntryHandle<TEntry>).Entry;
            }
            #endregion

            #endregion
        }
        #endregion

        #region Delegate Defs

        /// <summary>
        /// Read only delegate for instances.
        /// A standard delegate cannot be used due to the lightweight
        /// implementation requiring object types for the delegate parameters.
        /// </summary>
        public delegate void ValueDelegate(out TEntry entry,
                                     object instanceData,
                                     object propertyData,
                                     int arrayIndex,
                                     IECPropertyValue propertyValue);
        #region SetDelegate

        /// <summary>
        /// Set delegate for instances.
        /// </summary>
        public delegate void SetDelegate(object instanceData,
                                             object propertyData,
                                             int arrayIndex,
                                             IECPropertyValue propertyValue,
                                             TEntry value);
        #endregion
        #endregion

        #region Fields

        /// <summary>
        /// The delegate used determine if a string value is null or not.
        /// </summary>
        private IsNullDelegate m_isNullDelegate;
        /// <summary>
        /// The read only delegate.
        /// </summary>
        private ReadOnlyDelegate m_instanceReadOnlyDelegate;
        /// <summary>
        /// The value delegate.
        /// </summary>
        private ValueDelegate m_valueDelegate;
        /// <summary>
        /// The delegate for seting the value.
        /// </summary>
        private SetDelegate m_setDelegate;

        /// <summary>
        /// Type convert that may be used to convert a string to or from the entry type.
        /// </summary>
        static private Type s_converterType;
        /// <summary>
        /// Flag to signal the type is some ikind of angle type.
        /// </summary>
        static private bool s_isAngleType = false;

        /// <summary>
        /// The real ECClass used to construct the IECType.
        /// </summary>
        private LightweightClass m_realClass = null;
        #endregion

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        public LightweightEntryStructType(ValueDelegate getDelegate, SetDelegate setDelegate)
            : base()
        {
            // Every read goes through getDelegate; a null setDelegate makes every setter throw
            // ReadOnly before any conversion is tried.
            this.m_valueDelegate = getDelegate;
            this.m_setDelegate = setDelegate;
        }
        #endregion

        #region Delegate Implementations
        public IECType GetHeavyweight()
        {
            Type attr = ValueProviderAttribute.GetValueProviderType(typeof(TEntry));
            // The schema must be a ModelLightweightSchema or the cast throws InvalidCastException;
            // the heavyweight class is looked up by the same name as the lightweight RealClass.
            ModelLightweightSchema schema = (ModelLightweightSchema)this.RealClass.Schema;
            return schema.GetHeavyweightClass(this.RealClass.Name);
        }

        /// <summary>
        /// Delegate used to determine of the string value is null or not.
        /// </summary>
        public IsNullDelegate IsNullDelegate
        {
            get { return m_isNullDelegate; }
            set { m_isNullDelegate = value; }
        }

        /// <summary>
        /// Get the real ECClass used to construct the LightweightClass.
        /// </summary>
        public LightweightClass RealClass
        {
            get
            {
                // The class is cached after the first non-null result; if the attribute lookup
                // yields null or a class that is not a LightweightClass, the field stays null, the
                // lookup runs again on each access, and every forwarding member throws
                // NullReferenceException.
                if (m_realClass == null)
                {
                    m_realClass = EntryClassAttribute.GetClass(typeof(TEntry)) as LightweightClass;
                }
                return m_realClass;
            }
        }


        /// <summary>
        /// Return the Type converter which should be used when working with entry type.
        /// </summary>
        internal static EntryStringConverter<TEntry> Converter
        {
            // Each access creates a new converter instance, so no converter state carries over
            // between calls; with no registered type, Activator.CreateInstance throws
            // ArgumentNullException.
            get { return Activator.CreateInstance(s_converterType) as EntryStringConverter<TEntry>; }
        }

        /// <summary>
        /// Set the EntryTypeConverter for the type.
        /// </summary>
        /// <param name="entryTypeConverter">New type converter or null</param>
        public static void RegisterEntryTypeConverter(Type entryTypeConverter)
        {
            // Registration is allowed once per closed generic type, because static fields are
            // separate for each TEntry; a second call throws even when it passes the same
            // converter type.
            if (s_converterType != null)
            {
                throw new Exception("The converter is already registered");
            }
            s_converterType = entryTypeConverter;
            Activator.CreateInstance(s_converterType);
            if (s_converterType == null)
            {
                throw new Exception("The type is not compatible");
            }
            // The attribute search includes inherited attributes, so a converter deriving from an
            // angle converter also turns on angle formatting in GetExtendedType.
            if (s_converterType.GetCustomAttributes(typeof(AngleTypeConverterAttribute), true).Length > 0)
            {
                s_isAngleType = true;
            }
            // Attaching the converter attribute at runtime is what lets
            // TypeDescriptor.GetConverter on EntryHandle<TEntry> return
            // ECEntryStructTypeConverter<TEntry> in GetConverter.
            TypeDescriptor.AddAttributes(typeof(EntryHandle<TEntry>),
                new TypeConverterAttribute(typeof(ECEntryStructTypeConverter<TEntry>)));
        }

        /// <summary>
        /// Get the type converter used for the actual type.
        /// </summary>
        private static TypeConverter GetConverter()
        {
            TypeConverter ret;
            // After registration the converter comes from the handle type through the attribute
            // added at registration; before it, from TEntry's own TypeDescriptor converter, which
            // matches the value form GetNativeValue produces.
            if (IsTypeConverterHandled)
            {
                ret = TypeDescriptor.GetConverter(typeof(EntryHandle<TEntry>));
            }
            else
            {
                ret = TypeDescriptor.GetConverter(typeof(TEntry));
            }
            return ret;
        }

        /// <summary>
        /// Check if the type being handled is the entry handle wrapper or we are working directly with
        /// the entry type itself.
        /// </summary>
        private static bool IsTypeConverterHandled
        {
            get
            {
                // The registered converter type is the only switch between the handle form and the
                // bare form; it is static and is never cleared, so once it is set every instance
                // of this closed type uses handles.
                return (s_converterType != null);
            }
        }

        /// <summary>
        /// Get the XmlSerializer for this data.
        /// </summary>
        private static XmlSerializerAttribute GetXmlSerializer()
        {
            // The attribute is looked up on each call; when TEntry has none, the XML getter and
            // setter throw CantConvert.
            return XmlSerializerAttribute.GetXmlSerializer(typeof(TEntry));
        }

        /// <summary>
        /// Builds extended-type metadata keyed by TEntry's full type name, with an angle flag, a
        /// converter type and a WinForms editor type; call it after registration, or the converter
        /// recorded is TEntry's instead of the handle's.
        /// </summary>
        public static IECInstance GetExtendedType()
        {
            IECInstance ret = ECPropertyPane.CreateExtendedType(typeof(TEntry).ToString());
            if (s_isAngleType)
            {
                NamedValueAccessor<FormatAsAngleAccessor, bool>.SetIn(ret, true);
            }
            TypeConverter converter = GetConverter();
            if (converter != null)
            {
                ECPropertyPane.SetExtendedTypeTypeConverter(ret, converter.GetType());
            }
            // The editor is looked up on TEntry even when values travel as EntryHandle, and only
            // the type of the editor instance is recorded.
            object editType = TypeDescriptor.GetEditor(typeof(TEntry), typeof(System.Drawing.Design.UITypeEditor));
            if (editType != null)
            {
                ECPropertyPane.SetExtendedTypeWinFormUIEditor(ret, editType.GetType());
            }
            return ret;
        }

        /// <summary>
        /// Create a property value for an entry type.
        /// </summary>
        /// <param name="property">Property defintion for the property.</param>
        /// <param name="container">Container that will be associated with the property.</param>
        public IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            // Lightweight containers get a freezable lightweight struct value and any other
            // container gets a general ECStructValue, both with array index -1; the cast to
            // LightweightProperty throws if a lightweight container is paired with another
            // property kind.
            IECLightweightContainer light = container as IECLightweightContainer;
            if (light != null)
            {
                return new LightweightFreezableStructValue(light, (LightweightProperty)property, -1);
            }
            else
            {
                return new ECStructValue(property, container, -1);
            }
        }

        /// <summary>
        /// Return the type of data this type stores.
        /// </summary>
        public Type NativeCLRType
        {
            get
            {
                // Matches the object type GetNativeValue returns, so consumers that compare CLR
                // types see the handle type only after registration.
                if (IsTypeConverterHandled)
                {
                    return typeof(EntryHandle<TEntry>);
                }
                else
                {
                    return typeof(TEntry);
                }
            }
        }

        /// <summary>
        /// Given the instance, property data, and array index, return the Xml string associated with the property.
        /// </summary>
        /// <param name="instanceData">Instance data</param>
        /// <param name="propertyData">Custom data associated with the property.</param>
        /// <param name="arrayIndex">Array index.</param>
        public string GetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // The entry is read fresh through the get delegate on every call and serialized by the
            // serializer from TEntry's attribute.
            XmlSerializerAttribute serializer = GetXmlSerializer();
            if (null != serializer)
            {
                TEntry entry;
                m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
                return serializer.Serializer.Serialize(entry);
            }
            throw new ECObjectsException.CantConvert("Struct", "XmlString");
        }

        /// <summary>
        /// Sets an entry type value from the given Xml-serialized string.
        /// </summary>
        /// <param name="instanceData">Instance data</param>
        /// <param name="propertyData">Property data</param>
        /// <param name="value">Xml-serialized string</param>
        /// <param name="propVal">ECPropertyValue</param>
        public void SetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            XmlSerializerAttribute serializer = GetXmlSerializer();
            if (null != serializer)
            {
                object existing = null;
                // The current value is passed to Deserialize as the existing object, unwrapped
                // when it is a handle and passed as stored otherwise, for example a bare TEntry
                // when no converter is registered.
                EntryHandle<TEntry> data = propVal.NativeValue as EntryHandle<TEntry>;
                if (data != null)
                {
                    existing = data.Entry;
                }
                else
                {
                    existing = propVal.NativeValue;
                }

                // The deserialized object is cast to TEntry, which throws InvalidCastException for
                // any other result, and is stored through the set delegate.
                m_setDelegate(instanceData, propertyData, arrayIndex, propVal, (TEntry)serializer.Serializer.Deserialize(existing, value));
                return;
            }
            throw new ECObjectsException.CantConvert("XmlString", "Struct");
        }

        /// <summary>
        /// Given the instance, property data, and array index, return the string value associated with the property.
        /// </summary>
        /// <param name="instanceData">Instance data</param>
        /// <param name="propertyData">Custom data associated with the property.</param>
        /// <param name="arrayIndex">Array index.</param>
        public string GetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            TEntry entry;
            // Registration is read once so that the choice of converter and the wrapping of the
            // entry below use the same mode.
            bool isConvHandled = IsTypeConverterHandled;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);

            TypeConverter strConverter = GetConverter();
            if (strConverter != null && strConverter.CanConvertTo(typeof(System.String)))
            {
                // A custom-format converter takes priority because its overload also receives the
                // property value and the current culture, with coordinate index 0; the entry is
                // wrapped in a handle exactly when the converter was taken from the handle type.
                ECCustomFormatTypeConverter ecconv = strConverter as ECCustomFormatTypeConverter;
                if (ecconv != null)
                {
                    return ecconv.ConvertToString(propVal, null, 0, System.Globalization.CultureInfo.CurrentCulture,
                        isConvHandled?new EntryHandle<TEntry>(entry):(object)entry);
                }
                // A plain TypeConverter gets the same wrapped or bare value but no property
                // context.
                return strConverter.ConvertToString(isConvHandled?new EntryHandle<TEntry>(entry):entry);
            }
            // Used when there is no converter or it cannot produce strings, so the entry's own
            // ToString decides the text.
            return entry.ToString();
        }

        /// <summary>
        /// After registration each call returns a new handle around the entry read from the
        /// delegate; otherwise it returns the entry itself.
        /// </summary>
        public object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            TEntry entry;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
            if (IsTypeConverterHandled)
            {
                return new EntryHandle<TEntry>(entry);
            }
            return entry;
        }

        /// <summary>
        /// Given the instance, property data, and array index, set the string value associated with the property.
        /// </summary>
        /// <param name="instanceData">Instance data</param>
        /// <param name="propertyData">Custom data associated with the property.</param>
        /// <param name="arrayIndex">Array index.</param>
        /// <param name="propVal">Property holder.</param>
        /// <param name="value">Value to set</param>
        public void SetStringValue(object instanceData, object propertyData,
            int arrayIndex, IECPropertyValue propVal, string value)
        {
            // The read-only check comes first, so a property without a setter reports ReadOnly
            // even for text that could not be parsed.
            if (m_setDelegate == null)
            {
                throw new ReadOnly(propVal);
            }
            bool isConvHandled = IsTypeConverterHandled;
            TypeConverter converter = GetConverter();
            object convertedValue = null;
            if (converter != null)
            {
                // A custom-format converter is used only if it accepts the string for this
                // property; in that case the standard CanConvertFrom path is not tried.
                ECCustomFormatTypeConverter ecconv = converter as ECCustomFormatTypeConverter;
                if (ecconv != null)
                {
                    if (ecconv.CanConvertFromString(propVal, null, 0))
                        convertedValue = ecconv.ConvertFromString(propVal, null, 0, System.Globalization.CultureInfo.CurrentCulture, value);
                }
                else if (converter.CanConvertFrom(typeof(String)))
                {
                    convertedValue = converter.ConvertFromString(value);
                }
            }
            // A missing converter, a converter that refuses strings, and a converter that returns
            // null all end here and raise CantConvert naming this type.
            if (convertedValue == null)
            {
                throw new CantConvert("string", Name);
            }
            // Validation sees the converted value before unwrapping, which means a handle when a
            // converter is registered.
            propVal.Validate(convertedValue);

            TEntry entry = default(TEntry);
            // Unwrapping uses the mode captured before conversion; a converter that returns some
            // other type causes InvalidCastException on the cast.
            if (isConvHandled)
            {
                entry = ((EntryHandle<TEntry>)convertedValue).Entry;
            }
            else
            {
                entry = (TEntry)convertedValue;
            }
            m_setDelegate(instanceData, propertyData, arrayIndex, propVal, entry);
        }

        /// <summary>
        /// A read-only property still reports ReadOnly first; with a setter present, ints are never
        /// accepted and the call throws CantConvert.
        /// </summary>
        public void SetIntValue(object instanceData, object propertyData,
            int arrayIndex, IECPropertyValue propVal, int value)
        {
            if (m_setDelegate == null)
            {
                throw new ReadOnly(propVal);
            }
            throw new ECObjectsException.CantConvert("int", Name);
        }

        /// <summary>
        /// Given the instance, property data, and array index, return the double value associated with the property.
        /// </summary>
        /// <param name="instanceData">Instance data</param>
        /// <param name="propertyData">Custom data associated with the property.</param>
        /// <param name="arrayIndex">Array index.</param>
        public double GetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            TEntry entry;
            m_valueDelegate(out entry, instanceData, propertyData, arrayIndex, propVal);
            // Only entries that implement IValueProvider<double> give a number, for example an
            // entry whose Value is 2.5 returns 2.5; a null entry also becomes null under as and
            // falls through to CantConvert.
            IValueProvider<double> provider = entry as IValueProvider<double>;
            if (provider != null)
            {
                return provider.Value;
            }
            throw new ECObjectsException.CantConvert("Struct", "double");
        }

        /// <summary>
        /// Given the instance, property data, value and array index, set the double value associated with the property.
        /// </summary>
        /// <param name="instanceData">Instance data</param>
        /// <param name="propertyData">Custom data associated with the property.</param>
        /// <param name="arrayIndex">Array index.</param>
        /// <param name="value">Value</param>
        public void SetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            // Same order as SetIntValue: ReadOnly is reported before the rejection of the double
            // with CantConvert.
            if (m_setDelegate == null)
            {
                throw new ReadOnly(propVal);
            }
            throw new ECObjectsException.CantConvert("double", Name);
        }

        public void SetNativeValue(object instanceData, object propertyData,
            int arrayIndex, IECPropertyValue propVal, object value)
        {
            if (m_setDelegate == null)
            {
                throw new ReadOnly(propVal);
            }
            // The VariesEntryHolder sentinel is compared by reference and leaves the stored entry
            // untouched, so setting it does nothing.
            if (value == VariesEntryHolder.Get)
            {
                return;
            }
            TEntry entry;
            // A delayed holder carries text instead of an entry; it is applied in place to the
            // currently stored entry by a new converter using CurrentUICulture, which requires a
            // registered converter and a handle in NativeValue.
            DelayedEntryHolder<TEntry> holder = value as DelayedEntryHolder<TEntry>;
            if (holder != null)
            {
                EntryHandle<TEntry> oldValueHolder = propVal.NativeValue as EntryHandle<TEntry>;
                bool changed = Converter.SetFromString(oldValueHolder.Entry,
                                       System.Globalization.CultureInfo.CurrentUICulture, propVal, holder.StringValue);
                EntryHandle<TEntry> ret = new EntryHandle<TEntry>(oldValueHolder.Entry);
                // Only a real change reaches the set delegate, and it gets the same entry object
                // that was just changed; when SetFromString reports no change the method returns
                // without calling the setter.
                if (changed)
                {
                    //Force setting of value.
                    entry = ret.Entry;
                }
                else
                {
                    return;
                }
            }
            else
            {
                // Only direct values are validated; the delayed-text path above skips Validate.
                propVal.Validate(value);
                // Accepts either a handle or a bare TEntry; a null value that passes Validate
                // reaches the set delegate as a null entry, and any other type throws on the cast.
                EntryHandle<TEntry> entryHandle = value as EntryHandle<TEntry>;
                if (entryHandle != null)
                {
                    entry = entryHandle.Entry;
                }
                else
                {
                    entry = (TEntry)value;
                }
            }
            m_setDelegate(instanceData, propertyData, arrayIndex, propVal, entry);
        }

        /// <summary>
        /// Given the instance, property data, and array index, return the int value associated with the property.
        /// </summary>
        /// <param name="instanceData">Instance data</param>
        /// <param name="propertyData">Custom data associated with the property.</param>
        /// <param name="arrayIndex">Array index.</param>
        public int GetIntValue(object instanceData, object propertyData, int arrayIndex,
            IECPropertyValue propVal)
        {
            // Struct values never convert to int, so this throws without reading the entry.
            throw new ECObjectsException.CantConvert("Struct", "Int");
        }
        /// <summary>
        /// Read-only delegate instance
        /// </summary>
        public ReadOnlyDelegate IsReadOnlyDelegate
        {
            get { return m_instanceReadOnlyDelegate; }
            set { m_instanceReadOnlyDelegate = value; }
        }
        public bool TryGetDoubleValue(object instanceData, object propertyData,
            int arrayIndex, IECPropertyValue propVal, out double doubleValue)
        {
            // Always returns false with doubleValue 0 and never reads the entry.
            doubleValue = 0;
            return false;
        }

        public bool TryGetIntValue(object instanceData, object propertyData,
            int arrayIndex, IECPropertyValue propVal, out int intValue)
        {
            // Always returns false with intValue 0 and never reads the entry.
            intValue = 0;
            return false;
        }

        public bool TryGetNativeValue(object instanceData, object propertyData,
            int arrayIndex, IECPropertyValue propVal, out object nativeValue)
        {
            // Always returns true; exceptions from the get delegate propagate instead of turning
            // into false.
            nativeValue = this.GetNativeValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        public bool TryGetStringValue(object instanceData, object propertyData,
            int arrayIndex, IECPropertyValue propVal, out string stringValue)
        {
            // Always returns false with a null string and never reads the entry.
            stringValue = null;
            return false;
        }

        public bool TryGetXmlStringValue(object instanceData, object propertyData,
            int arrayIndex, IECPropertyValue propVal, out string stringValue)
        {
            // Always returns true; when TEntry has no XML serializer, the CantConvert from
            // GetXmlStringValue propagates.
            stringValue = this.GetXmlStringValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        Type IGenericTypeProvider.GenericType
        {
            // Always TEntry, even when NativeCLRType reports the handle type.
            get { return typeof(TEntry); }
        }

        #endregion

        #region Interface - IECClass - Implementations

        #region Delegate Implementations

        #region Methods

        public void Add(IECProperty property)
        {
            throw new NotImplementedException();

        }

        public void AddBaseClass(IECClass baseClass)
        {
            throw new NotImplementedException();

        }

        public IECClass[] BaseClasses
        {
            // This member and the other read-only class metadata below are taken from RealClass,
            // so they reflect the class found through TEntry's attribute.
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

        public IECProperty FindLocalProperty(string propertyName)
        {
            // Property lookup is done entirely by RealClass, so this type exposes exactly the
            // properties of that class.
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
            get { return RealClass.IsCustomAttribute; }
            set { throw new NotImplementedException(); }
        }

        public bool IsDomainClass
        {
            get { return RealClass.IsDomainClass; }
            set { throw new NotImplementedException(); }
        }

        public bool IsStruct
        {
            // Not forwarded: this type always reports itself as a struct, whatever RealClass says.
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

        #endregion

        #region From IECClassParentSync - Methods


        public bool AddDerivedClass(IECClass derivedClass)
        {
            throw new NotImplementedException();

        }

        public void ClassChanged(ClassChangeInfo changeInfo)
        {
            throw new NotImplementedException();

        }

        public System.Collections.Generic.IEnumerable<IECClass> DerivedClasses
        {
            // Derived classes are those recorded on RealClass, not classes derived from this
            // wrapper.
            get { return RealClass.DerivedClasses; }
        }

        public bool HasDerivedClasses
        {
            get { return RealClass.HasDerivedClasses; }
        }

        public System.Collections.Generic.IEnumerable<IECProperty> Properties(bool includeBaseClassProperties)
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

        public bool RemoveDerivedClass(IECClass derivedClass, ChangeOptions options)
        {
            throw new NotImplementedException();

        }

        public bool TraverseDerivedClasses(TraverseDerivedClassesDelegate traverseMethod, bool recursive, object arg)
        {
            return RealClass.TraverseDerivedClasses(traverseMethod, recursive, arg);

        }

        #endregion

        #region From IEnumerable - Methods

        /// <returns>Type-safe enumerator for an IECClass. As IEnumerable of IECProperty</returns>
        public IEnumerator<IECProperty> GetEnumerator()
        {
            // Both the typed and the untyped enumerators list RealClass's properties.
            return RealClass.GetEnumerator();
        }

        /// <returns>Enumerator for an IECClass. As IEnumerable</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return ((IEnumerable)RealClass).GetEnumerator();
        }

        #endregion

        #region From IECDescribed - Properties

        public string Description
        {
            get { return RealClass.Description; }
            set { throw new NotImplementedException(); }
        }

        #endregion

        #region From IECType - Methods

        /// <summary>
        /// Is the type containing this instance the base class or a derived class of the given type.
        /// </summary>
        public bool CanOverride(IECType overrideType)
        {
            // Override compatibility is decided by RealClass, not by this wrapper's own type.
            return RealClass.CanOverride(overrideType);
        }

        public IECPropertyValue CreateArrayMember(IECArrayValue owningArray, int arrayIndex)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Dump needs RealClass to be an ECCustomAttributeContainer; otherwise the cast throws
        /// InvalidCastException.
        /// </summary>
        public void Dump(System.IO.TextWriter output, string linePrefix)
        {
            ((ECCustomAttributeContainer)RealClass).Dump(output, linePrefix);
        }
        #endregion

        #region From IECTypeProperties - Properties

        #region From IECNamed - Properties

        public string DisplayLabel
        {
            get { return RealClass.DisplayLabel; }
            set { throw new NotImplementedException(); }
        }

        public string Name
        {
            // This name appears in the CantConvert errors the setters throw, so it is RealClass's
            // name.
            get { return RealClass.Name; }
            set { throw new NotImplementedException(); }
        }

        #endregion

        public bool IsDisplayLabelDefined
        {
            get { return RealClass.IsDisplayLabelDefined; }
        }

        #endregion

        #region From IECCustomAttributeContainer - Methods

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
            // Custom attribute queries, including the schema-qualified overloads below, all return
            // what RealClass holds.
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

        #region From IExtendableMetaData - Methods

        public IReadAndRemoveNamedValues<object> ExtendedData
        {
            get { throw new NotImplementedException(); }
        }

        public IAddAndSetNamedValues<object> ExtendedDataValueSetter
        {
            get { throw new NotImplementedException(); }
        }

        #endregion

        #region From IECType - Methods

        public void SetName(string newName, string newDisplayLabel, ChangeOptions options)
        {
            throw new NotImplementedException();
        }

        #endregion

        #region From IECType - Properties

        public string CustomStructSerializerName
        {
            get { return RealClass.CustomStructSerializerName; }
        }

        public bool RequiresCustomStructSerializer
        {
            get { return RealClass.RequiresCustomStructSerializer; }
        }

        #endregion

        #region From IECInvariantDisplayStrings - Properties

        public string InvariantDescription
        {
            get
            {
                // Built from TEntry's short CLR name; for an entry class named Distance the text
                // is LightweightEntryType<Distance>.
                return "LightweightEntryType<" + typeof(TEntry).Name + ">";
            }
        }

        public string InvariantDisplayLabel
        {
            get { return "DEV:LightweightEntryType Thingy"; }
        }

        #endregion

        #region From ISealable - Properties

        public bool IsFinal
        {
            get { return RealClass.IsFinal; }
            // Assignments are ignored, so IsFinal always reflects RealClass.
            set { /* Do nothing */ }
        }

        #endregion

        public IECInstance GetCustomAttributes(string schemaName, string className)
        {
            // The schema-qualified form passes both names unchanged to RealClass.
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

        #endregion

    }
}
