/*
 * Exposes one struct-valued lightweight EC property, or one element of an array of them, by
 * routing reads and writes through the property's type object. Each accessor looks up the member
 * type, unwrapping an array type to its element type. It passes that type the instance's data, the
 * property's data, the array index and this value. When no such type exists it falls back to the
 * base LightweightStructValue. Most accessors run inside ExceptionManager callbacks, and the
 * byte-array form is the XML string encoded as ASCII.
 */
using System;
using System.Text;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Formatting
{
    public class LightweightFreezableStructValue : LightweightStructValue, IECBinaryFormattableValue
    {
        #region private properties
        /// <summary>
        /// Null unless the property type implements IECLightweightType; if that type is also a
        /// LightweightArrayType, its element type is used instead, which may itself give null.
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
        /// Same lookup as MemberType, but for the null-check delegate that IsNull consults.
        /// </summary>
        private IECClassNullDelegate ECClassNullDelegate
        {
            get
            {
                IECClassNullDelegate type = Property.Type as IECClassNullDelegate;
                LightweightArrayType arrayType = type as LightweightArrayType;
                if (arrayType != null)
                    type = arrayType.ElementType as IECClassNullDelegate;

                return type;
            }
        }

        /// <summary>
        /// Requires Instance to be a LightweightInstance: otherwise the as-cast gives null and
        /// reading InstanceData throws.
        /// </summary>
        private object InstanceData
        {
            get { return (Instance as LightweightInstance).InstanceData;  }
        }

        /// <summary>
        /// Likewise requires Property to be a LightweightProperty.
        /// </summary>
        private object PropertyData
        {
            get { return (Property as LightweightProperty).PropertyData; }
        }
        #endregion

        public LightweightFreezableStructValue(IECLightweightContainer container, LightweightProperty property, int arrayIndex) :
            base(container, property, arrayIndex)
        {
        }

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
                            // Only the member-type path raises OnECPropertyValueChanged from this
                            // setter, and it does so after the write so listeners see the new
                            // value.
                            this.Instance.OnECPropertyValueChanged(this);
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
                // Writes call the base setter directly, outside the ExceptionManager wrapper and
                // without consulting the member type.
                base.DoubleValue = value;
            }
        }

        public override bool TryGetNativeValue(out object nativeValue)
        {
            // natVal is captured by both lambdas, so whichever one ran decides what is copied to
            // the out parameter; with a member type the read reports success unless GetNativeValue
            // throws.
            object natVal = null;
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
                    natVal = null;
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

                    // A value wrapped in an element named by AccessString is stripped to its inner
                    // text before storing. Example with AccessString "A": "<A>xyz</A>" has length
                    // 10, above 1*2+5 = 7, so start is 3, LastIndexOf("A") is 8, and length is
                    // 8-2-3 = 3, giving "xyz". "<A></A>" has length 7 and becomes empty.
                    if (xmlValue.StartsWith("<" + AccessString))
                    {
                        if (xmlValue.Length > AccessString.Length * 2 + 5)
                        {
                            int start = AccessString.Length + 2;
                            int length = xmlValue.LastIndexOf(AccessString) - 2 - start;
                            xmlValue = xmlValue.Substring(start, length);
                        }
                        else
                            xmlValue = string.Empty;
                    }

                    var memberType = MemberType;
                    // The stripped text goes to the member type, but the base setter receives the
                    // original, still-wrapped value.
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
                        IECClassNullDelegate nullDelegate = ECClassNullDelegate;
                        // True only when a null delegate exists and returns non-zero for this
                        // slot; a missing type or delegate means the value reports not null.
                        return nullDelegate != null && nullDelegate.IsNullDelegate != null && nullDelegate.IsNullDelegate(InstanceData, PropertyData, ArrayIndex, this) != 0;
                    });
            }
        }

        /// <summary>
        /// Calls the member type directly, without the exception wrapper used by the XmlStringValue
        /// override; ASCII encoding turns any non-ASCII character into '?'.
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
                // The decoded string reaches SetXmlStringValue unstripped, while the fallback goes
                // through the XmlStringValue setter and so loses any AccessString wrapper.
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
#endregion
    }
}
