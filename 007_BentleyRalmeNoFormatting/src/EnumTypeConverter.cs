/*
 * Maps an enum type to and from display strings, using a StandardIntsAttribute on that enum whose
 * display strings and integer values are paired by array index. The constructor looks up the
 * attribute once, and every other member reads it. When the enum has no such attribute, the
 * converter offers no standard values and hands all conversions to the base TypeConverter.
 * TranslateToStandardValues passes the same strings, integers and must-be-from-list flag to the
 * ECObjects property pane for a given property.
 */
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Schema;
using System.ComponentModel;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
    {
    public class EnumTypeConverter<TEnumType>: TypeConverter, IStandardValuesTranslator
        {
        StandardIntsAttribute m_intAttribute;
        public EnumTypeConverter()
            {
            // The check runs at construction, so a non-enum type argument fails as soon as the
            // converter is created rather than on the first conversion.
            if (!typeof(TEnumType).IsEnum)
                {
                throw new InvalidCastException("TEnumType must be an Enum");
                }
            var attributes = TypeDescriptor.GetAttributes(typeof(TEnumType));
            // The loop stops at the first StandardIntsAttribute it finds; other attributes set the
            // field to null, so it stays null if the enum has none.
            foreach (var au in attributes)
                {
                m_intAttribute = au as StandardIntsAttribute;
                if (m_intAttribute != null)
                    break;
                }
            }
        public override bool GetStandardValuesSupported(System.ComponentModel.ITypeDescriptorContext context)
            {
            return m_intAttribute != null;
            }

        public override bool GetStandardValuesExclusive(System.ComponentModel.ITypeDescriptorContext context)
            {
            return m_intAttribute != null && m_intAttribute.MustBeFromList;
            }

        public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
            {
            if (m_intAttribute != null)
                {
                List<TEnumType> values = new List<TEnumType>();
                // Each integer becomes an enum value through Enum.ToObject, which also accepts
                // integers that match no named member of the enum.
                foreach (int v in m_intAttribute.StandardValues())
                    {
                    values.Add((TEnumType)Enum.ToObject(typeof(TEnumType), v));
                    }
                return new System.ComponentModel.TypeConverter.StandardValuesCollection(values);
                }
            return null;
            }

       public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
            {
            if (sourceType == typeof(string))
                {
                return true;
                }
            return base.CanConvertFrom(context, sourceType);
            }
        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
            {
            if (value == null)
                return null;
            if (value.GetType() == typeof(string) && m_intAttribute != null)
                {
                string[] displayStrings = m_intAttribute.DisplayStrings();
                int[] intValues = m_intAttribute.StandardValues();
                // The same index iSt is read in both arrays, so each display string maps to the
                // integer at its position. For example, display strings "A","B" with values 1,4
                // turn "B" into the enum value 4. Matching is exact and case-sensitive.
                for (int iSt = 0; iSt <= displayStrings.GetUpperBound(0); iSt++)
                    {
                    if (displayStrings[iSt] == (string)value)
                        {
                        return Enum.ToObject(typeof(TEnumType), intValues[iSt]);
                        }
                    }
                }
            // Non-string input, a string that matches no display string, or a missing attribute
            // all end up in the base converter.
            return base.ConvertFrom(context, culture, value);
            }

        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
            {
            if (destinationType == typeof(string))
                {
                if (value == null)
                    {
                    return null;
                    }
                // A string value is returned as it is, without checking it against the display
                // list.
                if (value.GetType() == typeof(string))
                    {
                    return value;
                    }
                if (m_intAttribute != null)
                    {
                    string[] displayStrings = m_intAttribute.DisplayStrings();
                    int[] intValues = m_intAttribute.StandardValues();
                    int enumInt = (int)value;
                    // Searches the integers for the enum's value and returns the display string at
                    // the same index; if none matches, the base converter is used.
                    for (int iInt = 0; iInt <= intValues.GetUpperBound(0); iInt++)
                        {
                        if (intValues[iInt] == enumInt)
                            {
                            return displayStrings[iInt];
                            }
                        }
                    }
                }
                return base.ConvertTo(context, culture, value, destinationType);
            }

        #region IStandardValuesTranslator Members
        public void TranslateToStandardValues(IECProperty property)
            {
            // Nothing is done when the property is null or the enum has no attribute.
            if (property!=null && m_intAttribute != null)
                {
                ECPropertyPane.SetStandardIntValues(property,m_intAttribute.MustBeFromList, m_intAttribute.DisplayStrings(),m_intAttribute.StandardValues());
                }
            }

        #endregion
    }

    }
