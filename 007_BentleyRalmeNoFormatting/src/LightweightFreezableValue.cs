/*
 * Exposes one primitive lightweight EC property value, or one array element, and adds format flags
 * and an attached entry object on top of the plain value. Accessors find the relevant type object
 * on the property: the member type, the format-flags provider or the entry provider, each
 * unwrapped from an array type to its element type. They pass it the instance data, property data,
 * array index and this value. Without such a type they fall back to the base LightweightValue, to
 * -1 for format flags, or to null for the entry. Every accessor except the byte-array form runs
 * inside ExceptionManager callbacks.
 */
using System;
using System.Text;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Engineering;

namespace Bentley.RalmeNo.Formatting
{
    public class LightweightFreezableValue : LightweightValue, IECBinaryFormattableValue, IFormatFlagsProvider, IEntryProvider
    {
        #region private properties
        /// <summary>
        /// Null unless the property type implements IECLightweightType; an array type that also
        /// implements it is replaced by its element type.
        /// </summary>
        private IECLightweightType MemberType
        {
            get
            {
                IECLightweightType type = Property.Type as IECLightweightType;
                LightweightArrayType arrayType = type as LightweightArrayType;
                if (arrayType != null)
                    type = arrayType.ElementType as IECLightweightType;

                return type;
            }
        }

        /// <summary>
        /// Unlike MemberType, the property type itself is tried first, and the array element type
        /// is consulted only when the property type is not a provider. The result is null when
        /// neither is.
        /// </summary>
        private IFormatFlagsProviderType FormatFlagsProviderType
        {
            get
            {
                IFormatFlagsProviderType type = Property.Type as IFormatFlagsProviderType;
                if (type == null)
                {
                    LightweightArrayType arrayType = Property.Type as LightweightArrayType;
                    if (arrayType != null)
                        type = arrayType.ElementType as IFormatFlagsProviderType;
                }

                return type;
            }
        }

        /// <summary>
        /// Same two-step lookup as FormatFlagsProviderType, for the entry-provider interface.
        /// </summary>
        private IEntryProviderType EntryProviderType
        {
            get
            {
                IEntryProviderType type = Property.Type as IEntryProviderType;
                if (type == null)
                {
                    LightweightArrayType arrayType = Property.Type as LightweightArrayType;
                    if (arrayType != null)
                        type = arrayType.ElementType as IEntryProviderType;
                }

                return type;
            }
        }

        /// <summary>
        /// Requires Instance to be a LightweightInstance and Property a LightweightProperty;
        /// otherwise the as-cast gives null and the read throws.
        /// </summary>
        private object InstanceData
        {
            get { return (Instance as LightweightInstance).InstanceData; }
        }

        private object PropertyData
        {
            get { return (Property as LightweightProperty).PropertyData; }
        }
        #endregion

        public LightweightFreezableValue(IECLightweightContainer container, LightweightProperty property, int arrayIndex) :
            base(container, property, arrayIndex)
        { }

        #region overrides
        public override object NativeValue
        {
            get
            {
                return ExceptionManager.Instance.ManagedCallBack(() =>
                    {
                        var memberType = MemberType;
                        return (memberType != null) ? memberType.GetNativeValue(InstanceData, PropertyData, ArrayIndex, this) : base.NativeValue;
                    });
            }
            set
            {
                ExceptionManager.Instance.ManagedVoidCallBack(() =>
                    {
                        var memberType = MemberType;
                        if (memberType != null)
                        {
                            memberType.SetNativeValue(InstanceData, PropertyData, ArrayIndex, this, value);
                            // Raised after the write so listeners read the new value; the base
                            // path gets no notification from this setter.
                            Instance.OnECPropertyValueChanged(this);
                        }
                        else
                        {
                            base.NativeValue = value;
                        }
                    });
            }
        }

        public override double DoubleValue
        {
            get
            {
                return ExceptionManager.Instance.ManagedCallBack(() =>
                {
                    var memberType = MemberType;
                    return (memberType != null) ? memberType.GetDoubleValue(InstanceData, PropertyData, ArrayIndex, this) : base.DoubleValue;
                });
            }
            set
            {
                // Writes always go to the base value and never to the member type, even though
                // reads prefer the member type.
                ExceptionManager.Instance.ManagedVoidCallBack(() => { base.DoubleValue = value; });
            }
        }

        public override bool TryGetNativeValue(out object nativeValue)
        {
            object natVal = null;
            // Both lambdas write the captured natVal, which is then copied out; the second lambda
            // sets it to a boxed false, so a caller may receive false rather than null.
            bool result = ExceptionManager.Instance.ManagedCallBack(
                () =>
                {
                    var memberType = MemberType;
                    if (memberType != null)
                    {
                        natVal = memberType.GetNativeValue(InstanceData, PropertyData, ArrayIndex, this);
                        return true;
                    }
                    else
                    {
                        return base.TryGetNativeValue(out natVal);
                    }
                },
                () =>
                {
                    // NOTE: this causes Instances to clear their value-cache
                    // , because this LwEV doesn't know how to handle the nativ type.
                    natVal = false;
                }, false);

            nativeValue = natVal;
            return result;
        }

        public override string XmlStringValue
        {
            get
            {
                return ExceptionManager.Instance.ManagedCallBack(() =>
                {
                    var memberType = MemberType;
                    return (memberType != null) ? memberType.GetXmlStringValue(InstanceData, PropertyData, ArrayIndex, this) : base.XmlStringValue;
                },
                string.Empty);
            }
            set
            {
                ExceptionManager.Instance.ManagedVoidCallBack(() =>
                {
                    string xmlValue = value; 
                    // An element wrapper named by AccessString is cut off by position:
                    // AccessString.Length + 2 characters from the front and AccessString.Length +
                    // 3 from the back. With AccessString "Ab", "<Ab>42</Ab>" has length 11, above
                    // 2*2+5 = 9, so the substring starts at 4 and takes 11-9 = 2 characters,
                    // giving "42". "<Ab></Ab>" has length 9 and becomes empty.
                    if (xmlValue.StartsWith("<" + AccessString))
                    {
                        if (xmlValue.Length > AccessString.Length * 2 + 5)
                            xmlValue = xmlValue.Substring(AccessString.Length + 2, xmlValue.Length - (AccessString.Length * 2 + 5));
                        else
                            xmlValue = string.Empty;
                    }

                    var memberType = MemberType;
                    // With no member type the XML value is passed to the base class.
                    if (memberType != null)
                        memberType.SetXmlStringValue(InstanceData, PropertyData, ArrayIndex, this, xmlValue);
                    else
                        base.XmlStringValue = value;
                });
            }
        }

        public override bool IsNull
        {
            get
            {
                return ExceptionManager.Instance.ManagedCallBack(() =>
                    {
                        // .NET specific IsNull
                        LightweightPrimitiveType primitiveType = Property.Type as LightweightPrimitiveType;
                        // Only a LightweightPrimitiveType property type is asked, with no array
                        // unwrapping; any other type, or a missing delegate, reports not null.
                        return primitiveType != null && primitiveType.IsNullDelegate != null && primitiveType.IsNullDelegate(InstanceData, PropertyData, ArrayIndex, this) != 0;
                    });
            }
        }

        /// <summary>
        /// Reads the member type's XML string directly, outside the exception wrapper, and encodes
        /// it as ASCII, so non-ASCII characters become '?'.
        /// </summary>
        public byte[] ByteArrayValue
        {
            get
            {
                string stringValue = string.Empty;
                var memberType = MemberType;
                if (memberType != null)
                {
                    stringValue = memberType.GetXmlStringValue(InstanceData, PropertyData, ArrayIndex, this);
                }
                else
                {
                    stringValue = this.XmlStringValue;
                }

                return ASCIIEncoding.ASCII.GetBytes(stringValue);
            }
            set
            {
                // The decoded text reaches SetXmlStringValue without an AccessString wrapper being
                // removed; only the fallback through XmlStringValue strips it.
                string xmlString = ASCIIEncoding.ASCII.GetString(value);
                var memberType = MemberType;
                if (memberType != null)
                {
                    memberType.SetXmlStringValue(InstanceData, PropertyData, ArrayIndex, this, xmlString);
                }
                else
                {
                    this.XmlStringValue = xmlString;
                }
            }
        }

        /// <summary>
        /// Adds only the exception wrapper around the base answer, passing false as the callback's
        /// second argument.
        /// </summary>
        public override bool IsReadOnly
        {
            get
            {
                return ExceptionManager.Instance.ManagedCallBack(() =>
                {
                    return base.IsReadOnly;
                },
                false);
            }
        }
        #endregion

        #region private implementation

        #region IFormatFlagsProvider & IEntryProvider implementation
        int IFormatFlagsProvider.FormatFlags
        {
            get
            {
                return ExceptionManager.Instance.ManagedCallBack(() =>
                    {
                        var ffType = FormatFlagsProviderType; 
                        // Yields -1 when the property has no format-flags provider type.
                        return (ffType != null ) ? ffType.GetFormatFlags(InstanceData, PropertyData, ArrayIndex, this): -1;
                    },
                -1);
            }
            set
            {
                ExceptionManager.Instance.ManagedVoidCallBack(() =>
                {
                    var ffType = FormatFlagsProviderType;
                    // Without a provider type the write is dropped silently.
                    if (ffType != null) ffType.SetFormatFlags(InstanceData, PropertyData, ArrayIndex, this, value);
                });
            }
        }

        object IEntryProvider.Entry
        {
            get
            {
                return ExceptionManager.Instance.ManagedCallBack(() =>
                {
                    var entryProviderType = EntryProviderType;
                    // Null when the property has no entry-provider type.
                    return (entryProviderType != null) ? entryProviderType.GetEntry(InstanceData, PropertyData, ArrayIndex, this) : null;
                });
            }
            set
            {
                ExceptionManager.Instance.ManagedVoidCallBack(() =>
                    {
                        var entryProviderType = EntryProviderType;
                        // With a provider, the entry is stored and a change is raised. Without
                        // one, the entry goes through NativeValue, which in turn uses the member
                        // type or the base value.
                        if (entryProviderType != null)
                        {
                            entryProviderType.SetEntry(InstanceData, PropertyData, ArrayIndex, this, value);
                            Instance.OnECPropertyValueChanged(this);
                        }
                        else
                        {
                            NativeValue = value;
                        }
                    });
            }
        }
        #endregion

        #endregion
    }
}
