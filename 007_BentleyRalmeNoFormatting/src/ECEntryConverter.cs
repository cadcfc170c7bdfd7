/*
 * Converts values of EC properties whose native value is an entry object, wrapped in EntryHandle,
 * to and from display strings. ECEntryTypeConverterBase is the entry point: it passes the entry,
 * or its raw value type, to an EntryStringConverter chosen by the two concrete subclasses, which
 * formats raw values through the FormattingProvidersManager provider named by ValueFormatterId.
 * When several property values are shown together and they differ, the Varies string is shown.
 * Typing that string back yields the VariesEntryHolder marker, and other text becomes a
 * DelayedEntryHolder that applies the string to each target entry later, in PopulateStruct.
 * EntryHandle carries an IsDifferentFlag that takes part in equality, so a handle around an edited
 * entry can be told apart from the handle it replaces.
 */
using System;
using System.Globalization;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.Validation;

using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.UI;
using System.ComponentModel;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Wraps one entry so it can serve as a native struct value; equality and ordering come from
    /// CompareTo, which treats two handles over the same entry or the same entity as equal only
    /// when their IsDifferentFlag values match.
    /// </summary>
    public class EntryHandle<TEntry> : IEntryHandle<TEntry>, IValueProviderHandle, IComparable, IECStructSerializer
        where TEntry : class, IComparable, IValueProvider
        {
        private TEntry m_entry;
        /// <summary>
        /// Starts false; ConvertFromString toggles it relative to the previous handle when a string
        /// edit changes the entry, and PopulateStruct copies it onto the handle already held by a
        /// non-lightweight struct.
        /// </summary>
        private bool m_isDifferentFlag = false;
        internal EntryHandle(TEntry entry)
            {
            m_entry = entry;
            }
        public TEntry Entry
            {
            get { return m_entry; }
            }
        internal bool IsDifferentFlag
            {
            get { return m_isDifferentFlag; }
            set { m_isDifferentFlag = value; }
            }
        /// <summary>
        /// Any object that is not an EntryHandle of the same TEntry is unequal; otherwise the
        /// result follows CompareTo, so a flag mismatch makes two handles over one entry unequal.
        /// </summary>
        public override bool Equals (object obj)
            {
            EntryHandle<TEntry> entry = obj as EntryHandle<TEntry>;
            if (null == entry)
                return false;
            return ((IComparable) this).CompareTo (entry) == 0;
            }
        public override int GetHashCode ()
            {
            return base.GetHashCode ();
            }
        public override string ToString ()
            {
            return base.ToString ();
            }
        public Type EntryType
            {
            get { return typeof (TEntry); }
            }


        /// <summary>
        /// Checks run in order: same entry reference, then the same Entity through the
        /// IEntityHolder views, then the entries' own CompareTo. The first two yield 0 when the
        /// flags match and -1 when they differ, so a flag mismatch never yields 1. A non-handle
        /// argument is passed straight to the entry's CompareTo.
        /// </summary>
        int IComparable.CompareTo (object obj)
            {
            EntryHandle<TEntry> entry = obj as EntryHandle<TEntry>;
            if (null != entry)
                {
                if (Object.ReferenceEquals (this.Entry, entry.Entry))
                    {
                    if (entry.m_isDifferentFlag != this.m_isDifferentFlag) //IsDifferent means this entry has seen at least one newvalue that is different than the oldvalue
                        return -1;
                    return 0;
                    }
                // Two distinct entry objects that hold the same Entity reference are treated here
                // like one entry.
                IEntityHolder entityHolderLeft = this.Entry as IEntityHolder;
                IEntityHolder entityHolderRight = entry.Entry as IEntityHolder;

                if (Object.ReferenceEquals (entityHolderLeft.Entity, entityHolderRight.Entity))
                    {
                    if (entry.m_isDifferentFlag != this.m_isDifferentFlag) //IsDifferent means this entry has seen at least one newvalue that is different than the oldvalue
                        return -1;
                    return 0;
                    }
                return this.Entry.CompareTo (entry.Entry);
                }
            return this.Entry.CompareTo (obj);
            }

        public IValueProvider Provider => m_entry;
        public Type ProviderType => EntryType;

        bool IECStructSerializer.LoadFromStruct (IECStructValue iecStruct, object context)
            {
            throw new NotSupportedException ();
            }

        /// <summary>
        /// A lightweight struct takes this handle as its native value. Any other struct keeps its
        /// existing handle and only receives this handle's IsDifferentFlag, so the entry object
        /// already stored there stays in place. Always reports success.
        /// </summary>
        bool IECStructSerializer.PopulateStruct (ref IECStructValue iecStruct)
            {
            LightweightStructValue light = (iecStruct as LightweightStructValue);
            if (null != light)
                {
                light.NativeValue = this;
                }
            else
                {
                IECPropertyValue nativeValue = iecStruct as IECPropertyValue;
                EntryHandle<TEntry> natEntry = nativeValue.NativeValue as EntryHandle<TEntry>;
                natEntry.IsDifferentFlag = this.IsDifferentFlag;
                }
            return true;
            }
        /// <summary>
        /// An IEntryProvider value supplies the entry directly; otherwise the native value is used.
        /// Either path yields null when the object is not a TEntry.
        /// </summary>
        public static TEntry GetEntryFromPropertyValue (IECPropertyValue value)
            {
            IEntryProvider entryProvider = value as IEntryProvider;
            // default logic regardless whether the EntryStringConverter was registered
            if (null != entryProvider)
                {
                return entryProvider.Entry as TEntry;
                }

            return value.NativeValue as TEntry;
            }
        }

    /// <summary>
    /// Per-entry-type strategy used by ECEntryTypeConverterBase: subclasses format and parse whole
    /// entries, while the virtual members handle the entry's raw value type through the formatting
    /// provider named by ValueFormatterId.
    /// </summary>
    public abstract class EntryStringConverter<TEntry> where TEntry : class, IValueProvider
        {
        /// <summary>
        /// Key used to look up the formatting provider in FormattingProvidersManager for raw
        /// values.
        /// </summary>
        public abstract string ValueFormatterId { get; }
        public abstract string ConvertToString (CultureInfo culture, IECPropertyValue propVal, TEntry entry);
        public abstract string ConvertToString (CultureInfo culture, IECPropertyValue propVal, IECStructValue entry);
        public abstract bool SetFromString (TEntry entry, CultureInfo culture, IECPropertyValue propVal, string str);
        public abstract TEntry CreateFromStringForUI (CultureInfo culture, string str);

        /// <summary>
        /// Formats only when the value's exact runtime type is the value-provider type declared for
        /// TEntry; a derived type or any other type gives an empty string.
        /// </summary>
        public virtual string ConvertValueTypeToString (CultureInfo culture, IECPropertyValue propVal, object value, object flags)
            {
            Type valuetype = ValueProviderAttribute.GetValueProviderType (typeof (TEntry));
            if (value.GetType () == valuetype)
                return FormattingProvidersManager.Instance[ValueFormatterId].FormatValue (value, flags);

            return string.Empty;
            }

        /// <summary>
        /// Parses without a type check, so callers check the native value's type first, as
        /// ConvertFromString does.
        /// </summary>
        public virtual object ConvertValueTypeFromString (CultureInfo culture, IECPropertyValue propVal, string stringValue, object flags)
            {
            return FormattingProvidersManager.Instance[ValueFormatterId].Parse (stringValue, flags);
            }

        /// <summary>
        /// Stores the value on the entry through ValueAsObject, with no conversion.
        /// </summary>
        public virtual void AssignValueToEntry (IECPropertyValue propVal, TEntry entry, object value)
            {
            entry.ValueAsObject = value;
            }
        }

    /// <summary>
    /// Lazily created single marker that ConvertFromString returns when the user keeps the Varies
    /// string, so that text is not applied as a value.
    /// </summary>
    class VariesEntryHolder
        {
        private VariesEntryHolder () { }
        public static VariesEntryHolder Get
            {
            get
                {
                if (null == s_variesEntryHolder)
                    s_variesEntryHolder = new VariesEntryHolder ();
                return s_variesEntryHolder;
                }
            }
        private static VariesEntryHolder s_variesEntryHolder = null;
        }

    /// <summary>
    /// Holds text entered for a multi-value edit until PopulateStruct runs for each target struct,
    /// so the entry of each target is updated from the same string and property value.
    /// </summary>
    class DelayedEntryHolder<TEntry> : IECStructSerializer where TEntry : class, IComparable, IValueProvider

        {
        internal DelayedEntryHolder (string stringValue, EntryStringConverter<TEntry> converter, IECPropertyValue propVal)
            {
            m_stringValue = stringValue;
            m_converter = converter;
            m_propVal = propVal;
            }
        public string StringValue
            {
            get { return this.m_stringValue; }
            }

        public bool LoadFromStruct (IECStructValue iecStruct, object context)
            {
            throw new NotSupportedException ();
            }

        /// <summary>
        /// Expects the struct to be a property value whose native value is an EntryHandle. The
        /// string is applied to that handle's entry in the current UI culture, then a lightweight
        /// struct gets the same handle set back as its native value. The result of SetFromString is
        /// not used, and true is returned.
        /// </summary>
        public bool PopulateStruct (ref IECStructValue iecStruct)
            {
            EntryHandle<TEntry> handle = (iecStruct as IECPropertyValue).NativeValue as EntryHandle<TEntry>;
            m_converter.SetFromString (handle.Entry, CultureInfo.CurrentUICulture, m_propVal, this.StringValue);
            LightweightStructValue light = (iecStruct as LightweightStructValue);
            if (null != light)
                {
                light.NativeValue = handle;
                }
            return true;
            }

        private string m_stringValue;
        private EntryStringConverter<TEntry> m_converter;
        private IECPropertyValue m_propVal;
        }
    /// <summary>
    /// Type converter that routes EC property display and editing through an EntryStringConverter;
    /// the subclasses below only choose which converter is passed in.
    /// </summary>
    public class ECEntryTypeConverterBase<TEntry> : BaseECTypeConverter
        where TEntry : class, IComparable, IValueProvider
        {
        public ECEntryTypeConverterBase(EntryStringConverter<TEntry> converter) : base ()
            {
            m_converter = converter;
            }
        /// <summary>
        /// Null becomes empty and a string passes through unchanged. Without a descriptor, a single
        /// value is shown; with one, all child values are compared first and only a common value is
        /// shown.
        /// </summary>
        public override string ConvertToString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, object value)
            {
            if (null == value)
                return String.Empty;

            if (value.GetType () == typeof (string))
                return (string)value;

            if (null == propertyDescriptor)
                {
                // can be single cell (e.g. in a property grid) (handled below) or an array element (handled below)
                // first check to see if value is the native value of the single cell (it was modified)
                Type valuetype = ValueProviderAttribute.GetValueProviderType (typeof (TEntry));
                // The value is a raw value of the provider type rather than a handle, for example
                // after a single cell was edited; format flags default to 0 when the property
                // value offers none.
                if (value.GetType () == valuetype)
                    {
                    IFormatFlagsProvider ff = propVal as IFormatFlagsProvider;
                    return m_converter.ConvertValueTypeToString (culture, propVal, value, (null != ff) ? ff.FormatFlags : 0);
                    }
                else if (propVal.IsNull)
                    {
                    return String.Empty;
                    }
                else
                    {
                    EntryHandle<TEntry> handle = propVal.NativeValue as EntryHandle<TEntry>;
                    if (null == handle || null == handle.Entry)
                        return String.Empty;

                    return m_converter.ConvertToString (culture, propVal, handle.Entry);
                    }
                }
            else
                {
                bool isNull = true;

                // Walks the children, comparing each to the previous value: null-ness when the
                // previous value is null, otherwise Equals on the native values. For example,
                // children A, A, B stop at B with isNull false, and the Varies string results; A,
                // A, A leave isNull true with propVal at the last child. With no children, propVal
                // is unchanged and isNull stays true.
                foreach (IECPropertyValue childPropVal in propertyDescriptor)
                    {
                    if (propVal.IsNull)
                        isNull = childPropVal.IsNull;
                    else
                        isNull = propVal.NativeValue.Equals (childPropVal.NativeValue);

                    if (!isNull)
                        break;

                    // Advancing makes the next comparison use the child just matched, and leaves
                    // propVal on a matching value for the formatting below.
                    propVal = childPropVal;
                    }

                // represent a single ECInstance value
                if (isNull)
                    {
                    Type valuetype = ValueProviderAttribute.GetValueProviderType (typeof (TEntry));
                    // This could be the native value when reading all arrays in at once (see ToNativeValue)
                    if (value.GetType () == valuetype)
                        {
                        IFormatFlagsProvider ff = propVal as IFormatFlagsProvider;
                        return m_converter.ConvertValueTypeToString (culture, propVal, value, (null != ff)? ff.FormatFlags : 0);
                        }


                    // Only a handle that holds an entry is formatted; otherwise the empty string
                    // is returned.
                    EntryHandle<TEntry> handle = propVal.NativeValue as EntryHandle<TEntry>;

                    if (null == handle || null == handle.Entry)
                        return String.Empty;

                    if (null != handle)
                        return m_converter.ConvertToString (culture, propVal, handle.Entry);
                    else if (null != (propVal as IECStructValue))
                        return m_converter.ConvertToString (culture, propVal, (IECStructValue)propVal);

                    throw new ECObjects.ECObjectsException.CantConvert (value.GetType ().FullName, typeof (string).FullName);
                    }
                else
                    {
                    // At least one child differed, so the shared Varies string stands in for the
                    // values.
                    return ECHelper.VariesString;
                    }
                }
            }

        /// <summary>
        /// Only string conversions with a context are handled here: a handle is formatted directly,
        /// and any other value goes through ConvertToString with coordinate index -1.
        /// </summary>
        public override object ConvertTo (ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
            if (destinationType == typeof (string) && null != context)
                {
                EntryHandle<TEntry> handle = value as EntryHandle<TEntry>;
                if (null != handle)
                    return m_converter.ConvertToString (culture, GetPropertyValue (context), handle.Entry);

                return ConvertToString (GetPropertyValue (context), context.PropertyDescriptor as ECEnumerablePropertyDescriptor, -1, culture, value);
                }
            return base.ConvertTo (context, culture, value, destinationType);
            }

        /// <summary>
        /// Outcomes in order: the Varies string yields the marker, more than one property yields a
        /// DelayedEntryHolder, no property value yields a fresh handle built for the UI, an
        /// existing handle's entry is updated in place, and a raw native value is parsed; anything
        /// else returns null.
        /// </summary>
        public override object ConvertFromString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, string value)
            {
            if (value == ECHelper.VariesString)
                {
                return VariesEntryHolder.Get;
                }
            // Counts the descriptor's children; no descriptor counts as one. An empty descriptor
            // counts zero and falls through like a single property.
            int propertyCount = 0;
            if (propertyDescriptor != null)
                {
                foreach (IECPropertyValue child in propertyDescriptor)
                    {
                    propertyCount++;
                    }
                }
            else
                {
                propertyCount = 1;
                }

            if (propertyCount > 1)
                {
                return new DelayedEntryHolder<TEntry> (value, m_converter, propVal);
                }
            // Currency EntryHandle, no need to synch with property grid
            if (null == propVal)
                {
                return new EntryHandle<TEntry> (m_converter.CreateFromStringForUI (culture, value));
                }
            EntryHandle<TEntry> nativeEntryHandle = propVal.NativeValue as EntryHandle<TEntry>;
            if (null != nativeEntryHandle)
                {
                // SetFromString changes the existing entry in place and reports whether the value
                // differs from the old one.
                bool entryIsDifferentThanOld = m_converter.SetFromString (nativeEntryHandle.Entry, culture, propVal, value);
                EntryHandle<TEntry> newEntryHandle = new EntryHandle<TEntry> (nativeEntryHandle.Entry); //the input entry and the output entry must be different objects for PG to act correctly..
                // Toggling against the old handle's flag makes the new handle compare unequal to
                // the old one even though both wrap the same entry: an old flag of false and a
                // changed value give true, so CompareTo returns -1. When the value is unchanged,
                // the new flag stays false.
                if (entryIsDifferentThanOld)
                    newEntryHandle.IsDifferentFlag = !nativeEntryHandle.IsDifferentFlag;

                return newEntryHandle;
                }
            else
                {
                // Raw-value case: the property holds the provider's value type directly, so the
                // string is parsed with the property's format flags, or 0 when it has none.
                Type valuetype = ValueProviderAttribute.GetValueProviderType (typeof (TEntry));
                if (null != propVal.NativeValue && propVal.NativeValue.GetType () == valuetype)
                    {
                    IFormatFlagsProvider ff = propVal as IFormatFlagsProvider;
                    return m_converter.ConvertValueTypeFromString (culture, propVal, value, (null != ff) ? ff.FormatFlags : 0);
                    }
                return null;
                }
            }

        /// <summary>
        /// Strings go through ConvertFromString, or straight to a new UI handle when there is no
        /// context. A handle of this exact type is returned as is, and an entry of the exact TEntry
        /// type is wrapped. Derived types fall to the base converter.
        /// </summary>
        public override object ConvertFrom (ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            string s = value as string;
            if (s != null)
                {
                if (null == context)
                    return new EntryHandle<TEntry> (m_converter.CreateFromStringForUI (culture, s));
                return ConvertFromString (GetPropertyValue (context), context.PropertyDescriptor as ECEnumerablePropertyDescriptor, -1, culture, s);
                }
            if (typeof (EntryHandle<TEntry>) == value.GetType ())
                return value;
            if (typeof (TEntry) == value.GetType ())
                return new EntryHandle<TEntry> ((TEntry)value);
            return base.ConvertFrom (context, culture, value);
            }

        /// <summary>
        /// Accepts the exact TEntry and EntryHandle types, matching the exact-type checks in
        /// ConvertFrom; other sources are left to the base converter.
        /// </summary>
        public override bool CanConvertFrom (ITypeDescriptorContext context, Type sourceType)
            {
            if (typeof (TEntry) == sourceType)
                {
                return true;
                }
            if (typeof (EntryHandle<TEntry>) == sourceType)
                {
                return true;
                }

            return base.CanConvertFrom (context, sourceType);
            }

        private EntryStringConverter<TEntry> m_converter;
        }

    /// <summary>
    /// Uses the converter exposed by LightweightEntryType for TEntry.
    /// </summary>
    public class ECEntryTypeConverter<TEntry> : ECEntryTypeConverterBase<TEntry>
        where TEntry : class, IComparable, IValueProvider
        {
        public ECEntryTypeConverter ()
            : base (LightweightEntryType<TEntry>.Converter)
            {
            }
        }

    /// <summary>
    /// Same behaviour as ECEntryTypeConverter, but takes its converter from
    /// LightweightEntryStructType.
    /// </summary>
    public class ECEntryStructTypeConverter<TEntry> : ECEntryTypeConverterBase<TEntry>
            where TEntry : class, IComparable, IValueProvider
        {
        public ECEntryStructTypeConverter ()
            : base (LightweightEntryStructType<TEntry>.Converter)
            {
            }
        }
    }
