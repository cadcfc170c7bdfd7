/*
 * Maps the standard TypeConverter entry points onto the EC custom-format string methods by first
 * finding the IECPropertyValue behind the descriptor context. ConvertTo, CanConvertFrom and
 * ConvertFrom each call GetPropertyValue. When it finds a value, they go to ConvertToString,
 * CanConvertFromString or ConvertFromString, passing a null enumerable descriptor and coordinate
 * index 0. Otherwise they fall back to the base converter. Subclasses supply the string
 * conversions and inherit the context handling.
 */
#region Using Directives

using System;
using System.Globalization;
using System.ComponentModel;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.EC.Controls;

#endregion Using Directives

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Base class for custom format type converters that work on an IECPropertyValue.
    /// </summary>
    public abstract class BaseECTypeConverter : ECCustomFormatTypeConverter
        {
        #region Protected methods
        /// <summary>
        /// Tries three sources in order and stops at the first non-null result: the context itself
        /// as a property provider context, then the context's property descriptor as a provider
        /// descriptor queried with context.Instance, then the first value of an
        /// ECEnumerablePropertyDescriptor. A null context yields null.
        /// </summary>
        protected IECPropertyValue GetPropertyValue(ITypeDescriptorContext context)
            {
            IECPropertyValue propVal = null;
            if (null != context)
                {
                IPropertyProviderTypeDescriptorContext ppDesc = context as IPropertyProviderTypeDescriptorContext;
                if (null != ppDesc)
                    {
                    propVal = ppDesc.PropertValue;
                    }
                if (null == propVal)
                    {
                    IPropertyProviderPropertyDescriptor providerDescriptor = context.PropertyDescriptor as IPropertyProviderPropertyDescriptor;
                    if (null != providerDescriptor)
                        {
                        propVal = providerDescriptor.GetPropertValue(context.Instance);
                        }
                    }
                if (null == propVal)
                    {
                    ECEnumerablePropertyDescriptor enumerableDescriptor = context.PropertyDescriptor as ECEnumerablePropertyDescriptor;
                    if (null != enumerableDescriptor)
                        {
                        // Only the first enumerated value is used. An empty enumeration leaves
                        // propVal null, so callers fall back to the base converter.
                        foreach (IECPropertyValue firstValue in enumerableDescriptor)
                            {
                            propVal = firstValue;
                            break;
                            }
                        }
                    }
                }

            return propVal;
            }
        #endregion Protected methods

        #region Public Overrides
        /// <summary></summary>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
            if (destinationType == typeof(string))
                {
                IECPropertyValue propVal = GetPropertyValue(context);
                if (null != propVal)
                    {
                    return ConvertToString(propVal, null, 0, culture, value);
                    }
                }
            // Non-string destinations, and contexts with no resolvable property value, get the
            // base converter's behavior.
            return base.ConvertTo(context, culture, value, destinationType);
            }

        /// <summary></summary>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
            {
            if (sourceType == typeof(string))
                {
                IECPropertyValue propVal = GetPropertyValue(context);
                if (null != propVal)
                    {
                    return CanConvertFromString(propVal, null, 0);
                    }
                }
            return base.CanConvertFrom(context, sourceType);
            }

        /// <summary></summary>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            var stringValue = value as string;
            if (stringValue != null)
                {
                // A string equal to ECHelper.VariesString is returned unchanged before any
                // property lookup, so it never reaches ConvertFromString.
                if (stringValue == ECHelper.VariesString)
                    {
                    return value;
                    }

                IECPropertyValue propVal = GetPropertyValue(context);
                if (null != propVal)
                    {
                    return ConvertFromString(propVal, null, 0, culture, stringValue);
                    }
                }
            return base.ConvertFrom(context, culture, value);
            }
        #endregion Public Overrides
        }
    }
