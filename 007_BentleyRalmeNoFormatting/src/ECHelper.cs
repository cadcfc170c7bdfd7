using System;
using Bentley.Exceptions;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Helper for working with ECTypeConverter, ExtendedTypes, and Custom Attributes
    /// </summary>
    public sealed class ECHelper
        {
        /// <summary>
        /// Name of CustomAttribute class handled as a special case. All other IECInstance custom
        /// attributes are ignorable by these type converters.
        /// </summary>
        internal const string BOOLEAN_DISPLAY_CLASSNAME = "BooleanEntryDisplay";

        /// <summary>
        /// Loaded lazily by EditorCustomAttributesSchema and then cached for the life of the
        /// process.
        /// </summary>
        private static IECSchema s_editorCustomAttributesSchema;
        private ECHelper()
            {
            }

        /// <summary>
        /// A special string you should look for in ECFieldVisibility (and other visibilities to be implemented) that
        /// indicates you should put value/property editors into IsReadOnly mode (display visually in panes and grids
        /// but not editable). Also indicates that when setting SetApplyToAll.Checked to true the value editor should
        /// not be enabled.
        /// </summary>
        public static string VariesString
            {
            get
                {
                return ECMultiInstancePropertyAdapter.VariesString;
                }
            }

        /// <summary>
        /// Convenience method to apply custom attributes (EditorCustomAttributes.BooleanDisplayStrings) to
        /// any ECProperty that is of boolType using ExtendedType="Boolean".
        /// </summary>
        /// <param name="property"></param>
        /// <param name="trueString"></param>
        /// <param name="falseString"></param>
        public static void SetBooleanDisplayStrings(IECProperty property, string trueString, string falseString)
            {
            if (null == property)
                {
                // A null property is rejected before any attribute is built.
                throw new ArgumentNullException ("property");
                }

            // The attribute is created by ECPropertyPane. The true and false strings are not
            // checked here.
            property.SetCustomAttribute (ECPropertyPane.CreateBooleanDisplayStringsAttribute (trueString, falseString));
            }

        internal static IECSchema EditorCustomAttributesSchema
            {
            get
                {
                // The lookup runs on every access until it succeeds. A successful result is
                // cached, and a failure throws.
                if (null == s_editorCustomAttributesSchema)
                    {
                    // Asks for version 1.0 or a later compatible version of the schema.
                    s_editorCustomAttributesSchema = ECObjects.ECObjects.LocateSchema ("EditorCustomAttributes", 1, 0, SchemaMatchType.LatestCompatible, null, null);
                    if (null == s_editorCustomAttributesSchema)
                        {
                        // A missing schema is treated as an environment fault and goes through
                        // ThrowingPolicy. It does not return null.
                        throw ThrowingPolicy.Apply (new EnvironmentalException ("Failed to locate ECSchema \"EditorCustomAttributes\" which should always be locatable via StandardSchemaLocator."));
                        }
                    }

                return s_editorCustomAttributesSchema;
                }
            }
        internal static IECClass ExtendedTypeClass
            {
            get
                {
                // Looked up by class name on every call. Nothing is cached here.
                return EditorCustomAttributesSchema.GetClass ("ExtendType");
                }
            }

        /// <summary>
        /// The EditorCustomAttributes class whose custom attribute marks a property that panes and grids do not show.
        /// </summary>
        public static IECClass HidePropertyClass
            {
            get
                {
                return EditorCustomAttributesSchema.GetClass ("HideProperty");
                }
            }

        /// <summary>
        /// Whether the property is marked as hidden (panes and grids give it no editor or column).
        /// </summary>
        public static bool GetHidden (IECProperty property)
            {
            return ECPropertyPane.IsHidden (property);
            }

        /// <summary>
        /// Whether the property only stores another property's locked state (custom attribute "IsLockProperty").
        /// </summary>
        public static bool IsLockProperty (IECProperty property)
            {
            return null != property.GetCustomAttributes ("IsLockProperty");
            }

        /// <summary>
        /// The value that stores the locked state of this value: the property of the same instance that the value's
        /// "LockProperty" custom attribute names ("PropertyName"); null when the property has no lock.
        /// </summary>
        public static IECPropertyValue GetLockPropertyValue (IECPropertyValue propertyValue)
            {
            IECInstance lockAttribute = propertyValue.Property == null ? null : propertyValue.Property.GetCustomAttributes ("LockProperty");
            if (null == lockAttribute || null == propertyValue.Instance)
                return null;
            return propertyValue.Instance.GetPropertyValue (lockAttribute["PropertyName"].StringValue);
            }

        /// <summary>
        /// The WinForms UI type editor an extended-type custom attribute names; null when it names none.
        /// </summary>
        public static Type GetExtendedTypeWinFormUIEditor (IECInstance extendedType)
            {
            IECPropertyValue editor = extendedType.GetPropertyValue ("WinFormUIEditor");
            if (null == editor || editor.IsNull || string.IsNullOrEmpty (editor.StringValue))
                return null;
            return Type.GetType (editor.StringValue);
            }

        /// <summary>
        /// Create a IECStructInstance for extended type in
        /// EditorCustomAttributes. Presently supports display
        /// or editing of doubles within ExtendedTypeConverters.
        /// </summary>
        /// <param name="extendedType">what type of extension</param>
        /// <returns>an IECStructInstance suitable for setting on ExtendedTypeECInstances
        /// property of IECProperty</returns>
        public static IECInstance GetExtendedTypeForPropertyExtendedType(ECPropertyPane.PropertyExtendedType extendedType)
            {
            // Each call builds a new instance. Only "Standard" is set, to the enum's integer
            // value.
            var eti = ExtendedTypeClass.CreateInstance ();
            eti["Standard"].IntValue = (int) extendedType;
            return eti;
            }
        }
    }
