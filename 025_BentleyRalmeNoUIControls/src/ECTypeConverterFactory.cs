using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Globalization;


using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.Formatting;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.UI.Controls
    {
    /// <summary>
    /// Type converter factory for populating dropdown lists in property grids.
    /// </summary>
    /// <remarks>
    /// This is helper class is responsible for identifying and supporting StandardValues and BooleanDisplay ECCustomAttributes.
    /// </remarks>
    public sealed class ECTypeConverterFactory
        {
        internal const string STANDARD_VALUES_CLASSNAME = "StandardValues";
        internal const string BOOLEAN_DISPLAY_CLASSNAME = "BooleanDisplay";
        internal const string EXTENDEDTYPE_CLASSNAME = "ExtendType";

        private ECTypeConverterFactory()
            {
            }

        /// <summary>
        /// customAttributeClassName is not used; primitives get BooleanDisplay or the pane's
        /// converter, and DPoint3d gets none.
        /// </summary>
        private static Type GetTypeConverter(IECProperty property, string customAttributeClassName)
            {
            // Parameter validation
            if (null == property)
                throw new ArgumentNullException("property");

            IECType propertyType = property.Type;
            Type converter = null;

            // Handle the special case of Points
            IECPrimitiveType primitiveType = propertyType as IECPrimitiveType;
            if (null != primitiveType)
                {
                if (primitiveType.NativeCLRType == typeof(DPoint3d))
                    return converter;

                // BooleanDisplay?
                if (null != property.GetCustomAttributes(ECTypeConverterFactory.BOOLEAN_DISPLAY_CLASSNAME))
                    {
                    converter = typeof(ECBooleanDisplayTypeConverter);
                    }

                else
                    {
                    // Give them extended types
                    converter = ECPropertyPane.GetTypeConverter(property);
                    }

                }

            // Use the regular converter for structs and primitive arrays
            else
                converter = ECPropertyPane.GetTypeConverter(property);

            return converter;
            }

        /// <summary>
        /// Returns a TypeConverter type appropriate for the given IECProperty.
        /// </summary>
        /// <param name="property">IECProperty to retrieve converter type for.</param>
        /// <returns>System.Type of the converter, or null if there is none.</returns>
        public static Type GetTypeConverter(IECProperty property)
            {
            // we check to see if it's a standard value
            // otherwise we look for an extended type custom attribute
            if (null != property.GetCustomAttributes(ECTypeConverterFactory.STANDARD_VALUES_CLASSNAME))
                {
                return typeof(ECStandardValuesTypeConverter);
                }
            return GetTypeConverter(property, ECTypeConverterFactory.EXTENDEDTYPE_CLASSNAME);
            }

        /// <summary>
        /// Returns a UITypeEditor type appropriate for the given IECProperty.
        /// </summary>
        /// <param name="property">IECProperty to retrieve UITypeEditor type for.</param>
        /// <returns>System.Type.</returns>
        public static Type GetTypeEditor(IECProperty property)
            {
            // have to cast in order to prevent ambiguous call
            try
                {
                IEnumerable<IECInstance> customAttributes = ((IECCustomAttributeContainer)property).GetCustomAttributes();
                if (null != customAttributes)
                    {
                    foreach (IECInstance instance in customAttributes)
                        {
                        if (instance.ClassDefinition.Name == ECTypeConverterFactory.EXTENDEDTYPE_CLASSNAME)
                            {
                            return ECHelper.GetExtendedTypeWinFormUIEditor(instance);
                            }
                        }
                    }
                }
            catch (Exception)
                {
                }
            return null;
            }

        /// <summary>
        /// Returns an instance of a TypeConverter for the underlying IECProperty.
        /// </summary>
        /// <param name="property">IECProperty to retrieve TypeConverter instance for.</param>
        /// <returns>TypeConverter instance.</returns>
        public static TypeConverter GetTypeConverterInstance(IECProperty property)
            {
            return CreateTypeConverterInstance(GetTypeConverter(property));
            }

        /// <summary>
        /// Uses the public parameterless constructor; null type or failure to construct returns
        /// null.
        /// </summary>
        private static TypeConverter CreateTypeConverterInstance(Type converterType)
            {
            if (null != converterType)
                {
                try
                    {
                    return converterType.InvokeMember(null, BindingFlags.Public | BindingFlags.Instance | BindingFlags.CreateInstance, null, null, null, CultureInfo.CurrentCulture) as TypeConverter;
                    }
                catch (Exception)
                    {
                    }
                }
            return null;
            }

        }
    }
