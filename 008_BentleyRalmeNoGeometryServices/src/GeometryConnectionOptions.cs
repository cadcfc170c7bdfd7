using System;
using System.Collections.Generic;
using Bentley.Collections;
using Bentley.ECSystem.Repository;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Repository connection option that are specific to this repository.
    /// </summary>
    public class GeometryConnectionOptions
    {
        /// <summary>
        /// The format, the parser and the writer below all use this field ID. Changing it stops
        /// stored ConnectionInfo fields from matching.
        /// </summary>
        internal const string ALLOW_EDITING = "AllowEditing";

        private bool m_allowEditingOption;

        private class ECRepositoryConnectionOptionsAccessor : NamedValueAccessor<ECRepositoryConnectionOptionsAccessor, GeometryConnectionOptions>
        { }

        /// <summary>
        /// Constructor for GeometryConnectionOptions.  Intializes properties with default values.
        /// </summary>
        public GeometryConnectionOptions()
        {
            CreateConnectionOptions(null);
        }

        /// <summary>
        /// Constructor for GeometryConnectionOptions, parses ConnectionInfo object to intialize properties.
        /// </summary>
        /// <param name="connectionInfo">ConnectionInfo used to open ECRepository.</param>
        public GeometryConnectionOptions(ConnectionInfo connectionInfo)
        {
            CreateConnectionOptions(connectionInfo);
        }

        private void CreateConnectionOptions(ConnectionInfo connectionInfo)
        {
            // Resetting first means that assigning a null or field-less ConnectionInfo through
            // ConnectionInfoObject turns editing off instead of keeping the old value.
            m_allowEditingOption = false;
          
            if (connectionInfo == null)
                return;

            ConnectionFieldInfo allowEditingField = connectionInfo.GetField(ALLOW_EDITING);
            if (allowEditingField != null)
            {
                // Only an exact, case-sensitive match with the name of AllowEditingOptions.Yes
                // enables editing. No, any other text or a null value leaves it off.
                m_allowEditingOption = allowEditingField.Value == Enum.GetName(typeof(AllowEditingOptions), AllowEditingOptions.Yes);
            }
        }

        private ConnectionInfo CreateConnectionInfoObjectFromOptions()
        {
            ConnectionFormatInfo connInfoFields = GetConnectionFormat();
            List<ConnectionFieldInfo> fields = new List<ConnectionFieldInfo>();
            // There is one field per option in GetConnectionFormat, so options added there appear
            // here automatically. Fields other than AllowEditing are written with an empty value.
            foreach (ConnectionFormatFieldInfo field in connInfoFields.Fields)
            {
                ConnectionFieldInfo fieldValue = new ConnectionFieldInfo();
                fieldValue.ID = field.ID;

                if (fieldValue.ID == ALLOW_EDITING)
                {
                    fieldValue.Value = Enum.GetName(typeof(AllowEditingOptions), m_allowEditingOption ? AllowEditingOptions.Yes : AllowEditingOptions.No);
                }
                else
                {
                    fieldValue.Value = "";
                }
                fields.Add(fieldValue);
            }

            return new ConnectionInfo
            {
                Fields = fields.ToArray()
            };
        }

        /// <summary>
        /// Gets options that are supported by this repository.
        /// </summary>
        /// <returns>Options that are supported by this repository.</returns>
        public static ConnectionFormatInfo GetConnectionFormat()
        {
            return GetConnectionFormat(null);
        }

        /// <summary>
        /// Gets options that are supported by this repository.
        /// </summary>
        /// <param name="extendedParameters">The extended parameters.   None are supported by this overload.</param>
        /// <returns>Options that are supported by the ecrepository data source.</returns>
        public static ConnectionFormatInfo GetConnectionFormat(IExtendedParameters extendedParameters)
        {
            // extendedParameters is never read, so both overloads return the same format.
            ConnectionFormatInfo format = new ConnectionFormatInfo();
            format.LocationBrowsing = ConnectionFormatInfo.LocationBrowsingType.File;
            format.FileFilter = Resources.GetLocalizedString(LocalizedStrings.RepositoryFileTypes);


            // To add new options, simply add them below and values will be parsed in CreateConnectionOptions(ConnectionInfo)
            format.Fields = new ConnectionFormatFieldInfo[1];
            format.Fields[0] = new ConnectionFormatFieldInfo();
            format.Fields[0].ID = ALLOW_EDITING;
            format.Fields[0].DisplayName = Resources.GetLocalizedString(LocalizedStrings.AllowEditingDisplayLabel);
            format.Fields[0].IsCredential = false;
            format.Fields[0].AllowCustomValue = false;
            // DisplayValues and Values are paired by index, No first and then Yes, so both arrays
            // must keep the same length and order.
            format.Fields[0].DisplayValues = new string[] { Resources.GetLocalizedString(LocalizedStrings.AllowEditingOptionsNo), Resources.GetLocalizedString(LocalizedStrings.AllowEditingOptionsYes) };
            format.Fields[0].Values = new string[] { AllowEditingOptions.No.ToString(), AllowEditingOptions.Yes.ToString() };

            return format;
        }

        /// <summary>
        /// Gets or sets the AllowEditing option of this connection
        /// </summary>
        public bool AllowEditing
        {
            get { return m_allowEditingOption; }
            set { m_allowEditingOption = value; }
        }

        /// <summary>
        /// Gets or sets an equivalent ConnectionInfo object from the repository connection options.
        /// </summary>
        public ConnectionInfo ConnectionInfoObject
        {
            get
            {
                return CreateConnectionInfoObjectFromOptions();
            }
            set
            {
                CreateConnectionOptions(value);
            }
        }

        /// <summary>
        /// Returns whether the connection info contains the same options as the ECRepositoryConnectionOptions object.
        /// </summary>
        /// <param name="connectionInfo">The connection info to compare.</param>
        /// <returns>True if connection info has equivalent values as this object.</returns>
        public bool IsConnectionInfoHasSameValues(ConnectionInfo connectionInfo)
        {
            // Only the fields this object emits are compared, so extra fields in connectionInfo
            // are ignored. connectionInfo must not be null because it is dereferenced without a
            // check. Values are compared with ordinal string equality.
            foreach (ConnectionFieldInfo field in CreateConnectionInfoObjectFromOptions().Fields)
            {
                ConnectionFieldInfo infoField = connectionInfo.GetField(field.ID);

                if (infoField == null || infoField.Value != field.Value)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Stores a RepositoryConnectionOptions in an IAddAndSetNamedValues container 
        /// </summary>
        /// <param name="context">The container to store the object in</param>
        /// <param name="options">The options object to store</param>
        public static void SetOptions(IAddAndSetNamedValues<object> context, GeometryConnectionOptions options)
        {
            ECRepositoryConnectionOptionsAccessor.SetIn(context, options);
        }

        /// <summary>
        /// Extracts a GeometryConnectionOptions from an IReadAndRemoveNamedValues container 
        /// </summary>
        /// <param name="context">The container to extract the item from</param>
        /// <returns>The extracted GeometryConnectionOptions</returns>
        public static GeometryConnectionOptions GetOptions(IReadAndRemoveNamedValues<object> context)
        {
            GeometryConnectionOptions result;
            ECRepositoryConnectionOptionsAccessor.TryGetFrom(context, out result);
            // A missing entry yields a new default object with editing off. It is not stored back,
            // so changes to it are lost unless it is passed to SetOptions.
            if (result == null)
            {
                result = new GeometryConnectionOptions();
            }
            return result;
        }
    }
}
