/*
 * Converts option-entry properties between display text and OptionEntryHandle objects by handing
 * the work to an IDynamicOptionEntryCalculator attached to the EC property.
 * GetDynamicOptionEntryCalculatorAttribute wraps a calculator in a lightweight custom-attribute
 * instance. At conversion time that attribute is looked up on the property resolved from the
 * descriptor context, and its instance data is cast back to the calculator. ExtendedType registers
 * this converter for the extended type named by TypeName. Without a calculator, conversions fall
 * back to the base converter and the standard-value list is empty.
 */
#region Using Directives

using System;
using System.Globalization;
using System.ComponentModel;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.ECObjects.Lightweight;

#endregion Using Directives

namespace Bentley.RalmeNo.Formatting
    {
    public class DynamicOptionEntryTypeConverter : BaseCustomECTypeConverter
        {
        #region Private Static data
        private const string CLASS_DynamicOptionEntryCalculatorAttribute = "DynamicOptionEntryCalculatorAttribute";
        private const string TypeName = "Civil.UserInterface.DynamicOptionEntry";
        /// <summary>
        /// Both statics are created on first access and then reused by every converter instance.
        /// </summary>
        private static LightweightClass s_AttributeClass;
        private static IECInstance s_ExtendedType;
        #endregion Private Static data

        #region Private Static methods
        /// <summary>
        /// The same attribute class object both creates attributes and looks them up, so
        /// GetCustomAttributes searches with the very class that built them.
        /// </summary>
        private static LightweightClass Class
            {
            get
                {
                if (null == s_AttributeClass)
                    {
                    s_AttributeClass = new LightweightClass(CLASS_DynamicOptionEntryCalculatorAttribute);
                    s_AttributeClass.IsCustomAttribute = true;
                    }
                return s_AttributeClass;
                }
            }

        #endregion Private Static methods

        #region Public Static methods
        /// <summary>
        /// The calculator becomes the instance data that GetDynamicOptionEntryCalculator later
        /// casts back.
        /// </summary>
        public static IECInstance GetDynamicOptionEntryCalculatorAttribute(IDynamicOptionEntryCalculator calculator)
            {
            return Class.CreateInstance(calculator);
            }
        #endregion Public Static methods

        #region Public Static methods
        public static IECInstance ExtendedType
            {
            get
                {
                if (s_ExtendedType == null)
                    {
                    s_ExtendedType = ECPropertyPane.CreateExtendedType(TypeName);
                    ECPropertyPane.SetExtendedTypeTypeConverter(s_ExtendedType, typeof(DynamicOptionEntryTypeConverter));
                    }

                return s_ExtendedType;
                }
            }
        #endregion Public Static methods


        #region Private methods
        /// <summary>
        /// Returns null when the property value is null, the attribute is absent, the attribute is
        /// not a LightweightInstance, or its data is not a calculator.
        /// </summary>
        private IDynamicOptionEntryCalculator GetDynamicOptionEntryCalculator(IECPropertyValue propertyValue)
            {
            if (propertyValue != null)
                {
                IECInstance attribute = propertyValue.Property.GetCustomAttributes(Class);
                if (attribute != null)
                    {
                    LightweightInstance lightweight = attribute as LightweightInstance;
                    if (lightweight != null)
                        {
                        return lightweight.InstanceData as IDynamicOptionEntryCalculator;
                        }
                    }
                }
            return null;
            }
        #endregion Private methods

        #region Public methods/overrides
        /// <summary>
        /// Strings are accepted even when no calculator exists. In that case ConvertFrom passes
        /// them to the base converter.
        /// </summary>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
            {
            if (sourceType == typeof(string))
                {
                return true;
                }
            if (sourceType == typeof(OptionEntryHandle))
                {
                return true;
                }
            return base.CanConvertFrom(context, sourceType);
            }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
            {
            if (destinationType == typeof(string))
                {
                return true;
                }
            return base.CanConvertTo(context, destinationType);
            }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
            // A null value shows as an empty string for any destination type, because this check
            // runs before the destination is examined.
            if (value == null)
                {
                return string.Empty;
                }
            if (destinationType == typeof(string))
                {
                if (value is string)
                    {
                    return value;
                    }

                // propertyValue may be null here. The calculator lookup then returns null and the
                // base converter takes over.
                IECPropertyValue propertyValue = GetPropertyValue(context);
                IDynamicOptionEntryCalculator calculator = GetDynamicOptionEntryCalculator(propertyValue);
                if (calculator != null)
                    {
                    // A handle passed in takes priority. Otherwise the property's current native
                    // value supplies it, and the calculator renders its IntValue.
                    var integerEntry = value as OptionEntryHandle;
                    if (integerEntry == null)
                        {
                        integerEntry = propertyValue.NativeValue as OptionEntryHandle;
                        }
                    if (integerEntry != null)
                        {
                        return calculator.ConvertToString(propertyValue, culture, integerEntry.IntValue);
                        }
                    }
                }

            // Reached for non-string destinations, or when no calculator or handle is found.
            return base.ConvertTo(context, culture, value, destinationType);
            }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
            {
            var stringValue = value as string;
            if (stringValue != null)
                {
                IECPropertyValue propertyValue = GetPropertyValue(context);
                IDynamicOptionEntryCalculator calculator = GetDynamicOptionEntryCalculator(propertyValue);

                if (calculator != null)
                    {
                    // The calculator's parsed integer is wrapped in a new handle, with false as
                    // the handle's second argument.
                    return new OptionEntryHandle(
                        calculator.ConvertFromString(GetPropertyValue(context), culture, stringValue), false);
                    }
                }
            else
                {
                var integerEntry = value as OptionEntryHandle;
                if (integerEntry != null)
                    {
                    // Handles pass through unchanged, which matches CanConvertFrom accepting
                    // OptionEntryHandle.
                    return integerEntry;
                    }
                }

            return base.ConvertFrom(context, culture, value);
            }
        /// <summary>
        /// Marks the standard values as the complete set of allowed entries.
        /// </summary>
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
            {
            return true;
            }

        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
            {
            return true;
            }

        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
            {
            if (context != null)
                {
                IECPropertyValue propertyValue = GetPropertyValue(context);
                IDynamicOptionEntryCalculator calculator = GetDynamicOptionEntryCalculator(propertyValue);
                if (calculator != null)
                    {
                    return calculator.GetStandardValues(GetPropertyValue(context));
                    }
                }

            // A null-backed collection gives no standard values when there is no context or no
            // calculator.
            return new StandardValuesCollection(null);
            }
        #endregion Public methods/overrides
        }
    }
