/*
 * Maps the integer options of an Option property to and from display text. Both directions use one
 * StandardIntsAttribute, found once on TEnumType by the constructor. Its DisplayStrings and
 * StandardValues are parallel arrays that are matched by index. ConvertFrom turns a display string
 * into an OptionEntryHandle. ConvertTo turns a handle's integer back into its string.
 * TranslateToStandardValues copies the same lists onto an IECProperty. With no attribute, the
 * converter offers no standard values and passes the conversions on to the base class.
 */
using Bentley.RalmeNo.Objects;
using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using Bentley.ECObjects.UI;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Implementation of the IECPropertyTypeConverter interface for Option.<br />
    /// 
    /// This type converter is appropriate for use with the IECCustomTypeDescriptor for Option objects.<br />
    /// 
    /// Conversion from an a string to an Option requires a custom attribute of type <see cref="StandardIntsAttribute"/> on the generic type parameter.
    /// </summary>
    /// <typeparam name="TEnumType">Double type on which we can hang StandardInts (intList) custom attribute.</typeparam>
    public class ECOptionTypeConverter<TEnumType> : BaseCustomECTypeConverter, IStandardValuesTranslator
        {
        /// <summary>
        /// This stays null when TEnumType carries no StandardIntsAttribute, and every override
        /// checks it before use.
        /// </summary>
        StandardIntsAttribute m_intAttribute;

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECOptionTypeConverter ()
            {
            // Each pass overwrites the field, so it ends on the first matching attribute, or null
            // if none matches.
            foreach (Attribute attribute in TypeDescriptor.GetAttributes (typeof (TEnumType)))
                {
                m_intAttribute = attribute as StandardIntsAttribute;
                if (null != m_intAttribute)
                    {
                    break;
                    }
                }
            }

        #region Overrides

        public override bool GetStandardValuesSupported (ITypeDescriptorContext context)
            {
            return null != m_intAttribute;
            }

        public override bool GetStandardValuesExclusive (ITypeDescriptorContext context)
            {
            // The list is exclusive only when the attribute requires values to come from it.
            return null != m_intAttribute && m_intAttribute.MustBeFromList;
            }

        public override StandardValuesCollection GetStandardValues (ITypeDescriptorContext context)
            {
            if (null != m_intAttribute)
                {
                return new StandardValuesCollection (m_intAttribute.DisplayStrings ());
                }
            return null;
            }

        public override bool CanConvertFrom (ITypeDescriptorContext context, Type sourceType)
            {
            if (sourceType == typeof (string))
                {
                return true;
                }

            if (sourceType == typeof (OptionEntryHandle))
                {
                return true;
                }

            return base.CanConvertFrom (context, sourceType);
            }

        public override object ConvertFrom (ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            if (null == value)
                {
                return null;
                }

            // A handle is already the target form, so it is returned unchanged.
            var option = value as OptionEntryHandle;
            if (null != option)
                {
                return value;
                }

            // The multi-instance "varies" marker converts to null instead of an option.
            if ((string) value == ECHelper.VariesString)
                {
                return null;
                }

            var valueType = value.GetType ();
            if (valueType == typeof (string))
                {
                if (null != m_intAttribute)
                    {
                    var displayStrings = m_intAttribute.DisplayStrings ();
                    var standardValues = m_intAttribute.StandardValues ();
                    // The match is exact and case-sensitive. For example, with DisplayStrings
                    // {"Left","Right"} and StandardValues {1,2}, "Right" matches at i=1 and yields
                    // a handle for 2. Unmatched text falls through to base.ConvertFrom.
                    for (int i = 0; i <= displayStrings.GetUpperBound (0); i++)
                        {
                        if (displayStrings[i] == (string) value)
                            {
                            return new OptionEntryHandle (standardValues[i], false);
                            }
                        }
                    }
                }

            return base.ConvertFrom (context, culture, value);
            }

        public override object ConvertTo (ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
            if (destinationType == typeof (string))
                {
                if (null == value)
                    {
                    return null;
                    }

                var valueType = value.GetType ();
                if (valueType == typeof (string))
                    {
                    return value;
                    }

                if (null != m_intAttribute)
                    {
                    IECPropertyValue property = null;
                    var option = value as OptionEntryHandle;
                    if (null == option)
                        {
                        // When the value is not a handle, the handle is looked for on the property
                        // value taken from the context.
                        property = GetPropertyValue (context);
                        if (null != property)
                            {
                            option = property.NativeValue as OptionEntryHandle;
                            }
                        }

                    // Int32.MinValue marks "no integer found". An option whose integer is
                    // Int32.MinValue therefore never gets a display string here.
                    int intValue = Int32.MinValue;
                    if (null != option)
                        {
                        intValue = option.IntValue;
                        }
                    else
                        {
                        // If the property value is a struct instead of a handle, its "IntValue"
                        // member supplies the integer.
                        var structValue = property as IECStructValue;
                        if (null != structValue)
                            {
                            intValue = structValue.GetPropertyValue ("IntValue").IntValue;
                            }
                        }
                    
                    if (Int32.MinValue != intValue)
                        {
                        var displayStrings = m_intAttribute.DisplayStrings ();
                        var standardValues = m_intAttribute.StandardValues ();
                        // This is the reverse lookup by index. With the lists above, 2 returns
                        // "Right". An integer that is not listed falls through below.
                        for (int i = 0; i <= standardValues.GetUpperBound (0); i++)
                            {
                            if (standardValues[i] == intValue)
                                {
                                return displayStrings[i];
                                }
                            }
                        }
                    }
                }

            // Without a context this returns null, for any destination type, instead of calling
            // the base converter.
            if (null == context)
                {
                return null;
                }

            // Calls base.ConvertTo on the way out.
            return base.ConvertTo (context, culture, value, destinationType);
            }

        #endregion

        #region IStandardValuesTranslator Members

        /// <summary>
        /// Set display strings and value tuples on IECProperty for dealing with
        /// integer values that are used with lists.
        /// </summary>
        /// <param name="property"></param>
        public void TranslateToStandardValues (IECProperty property)
            {
            // This does nothing when either the property or the attribute is missing.
            if (null != property && null != m_intAttribute)
                {
                ECPropertyPane.SetStandardIntValues (property,
                                         m_intAttribute.MustBeFromList,
                                         m_intAttribute.DisplayStrings (),
                                         m_intAttribute.StandardValues ());
                }
            }

        #endregion
        }
    }
