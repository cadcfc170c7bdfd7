using System.ComponentModel;
using System.Drawing.Design;

using Bentley.RalmeNo.Objects;
using Bentley.Serialization;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// This class is used to load any type converters and property providers associated with a provider.
    /// It must be called before any properties can be displayed.
    /// </summary>
    /// <remarks>
    /// <para>
    /// This sample code shows how type converters can be associated with the providers.
    /// </para>
    /// <list type="bullet">
    /// <item>
    /// <description>
    /// For an example of creating a property provider associated with type, see 
    /// <see cref="IPropertyProviderPropertyDescriptor"/>.
    /// </description>
    /// </item>
    /// <item>
    /// <description>
    /// For more information on Property providers, see 
    /// <see cref="IValueProvider"/>.
    /// </description>
    /// </item>
    /// <item>
    /// <description>
    /// For more infromation on Type converters, see 
    /// <see cref="System.ComponentModel.TypeConverter"/>.
    /// </description>
    /// </item>
    /// </list>
    /// </remarks>
    public sealed class Loader
        {
        #region Internal & Private Members

        /// <summary>
        /// Private so that no instance is ever created; every member is static.
        /// </summary>
        private Loader () {}

        /// <summary>
        /// Guard for Load; set only once every registration step has run, so a throw part way
        /// leaves it false and the next call runs all steps again.
        /// </summary>
        private static bool s_loaded = false;
        private static void AddXmlSerializerAttribute ()
            {
            TypeDescriptor.AddAttributes (typeof (StringEntry), new XmlSerializerAttribute (typeof (StringEntryXmlSerializer)));
            TypeDescriptor.AddAttributes (typeof (BoolEntry), new XmlSerializerAttribute (typeof (BoolEntryXmlSerializer)));
            TypeDescriptor.AddAttributes (typeof (IntegerEntry), new XmlSerializerAttribute (typeof (IntegerEntryXmlSerializer)));
            TypeDescriptor.AddAttributes (typeof (FileSystemEntry), new XmlSerializerAttribute (typeof (FileSystemEntryXmlSerializer)));
            }

        private static void AddTypeConverters ()
            {
            TypeDescriptor.AddAttributes (typeof (StringEntry), new TypeConverterAttribute (typeof (ECStringEntryTypeConverter)));
            TypeDescriptor.AddAttributes (typeof (FileSystemEntry), new TypeConverterAttribute (typeof (FileSystemEntryTypeConverter)));
            TypeDescriptor.AddAttributes (typeof (FileSystemEntry), new EditorAttribute (typeof (FileSystemEntryTypeEditor), typeof (UITypeEditor)));
            TypeDescriptor.AddAttributes (typeof (BoolEntry), new TypeConverterAttribute (typeof (ECBoolEntryTypeConverter)));
            TypeDescriptor.AddAttributes (typeof (IntegerEntry), new TypeConverterAttribute (typeof (ECIntegerEntryTypeConverter)));
            TypeDescriptor.AddAttributes (typeof (DynamicOptionEntry), new TypeConverterAttribute (typeof (DynamicOptionEntryTypeConverter)));
            }

        #endregion Internal & Private Members

        /// <summary>
        /// Attempts to load all property providers and type converters associated with the providers.  Before finishing, sets a flag
        /// so that subsequent calls do nothing.
        /// </summary>
        public static void Load ()
            {
            if (!s_loaded)
                {
                // Plug-ins are instantiated before the attributes are added, so the settings
                // providers are created first, then the formatting providers.
                PlugInManager.Instance.InstantiatePlugIns (typeof (FormatSettingsProviderAttribute));
                PlugInManager.Instance.InstantiatePlugIns (typeof (FormattingProvidersAttribute));

                // TypeDescriptor.AddAttributes adds to the types without replacing what they
                // already declare, and the serializer is then found through
                // XmlSerializerAttribute.GetXmlSerializer.
                AddXmlSerializerAttribute ();
                // FileSystemEntry gets both a converter and a UITypeEditor, so the property grid
                // can show it as text and also open an editor for it.
                AddTypeConverters ();

                // Allows serialization of custom handles.
                DynamicXmlSerializer.CustomSerializationHandlers.Add (new EntryHandleXMLSerializer ());

                // Set last, so a failure in any earlier step leaves Load retryable; this also
                // means handlers added before the failure are added again on retry.
                s_loaded = true; // Loaded!
                }
            }
        }
    }
