using System;
using System.Drawing.Design;
using System.ComponentModel;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Implements a custom PropertyDescriptor that uses a Type Editor to provide editing services.
    /// </summary>
    public class TypeEditorPropertyDescriptor : PropertyDescriptor
        {
        #region Constructor
        /// <summary>
        /// Constructs a new instance.
        /// </summary>
        public TypeEditorPropertyDescriptor(Type editedType, object value, UITypeEditor typeEditor, TypeConverter typeConverter)
            : base("TypeEditorPropertyDescriptor", null)
            {
            // The same type is reported as both ComponentType and PropertyType.
            m_type = editedType;
            m_value = value;
            m_converter = typeConverter;
            m_editor = typeEditor;
            }

        #endregion Constructor

        #region Abstract PropertyDescriptor Override Methods
        /// <summary>
        /// Reset is never offered, which keeps the throwing ResetValue below from being reached
        /// through normal use.
        /// </summary>
        public override bool CanResetValue(object component)
            {
            return false;
            }
        public override Type ComponentType
            {
            get { return m_type; }
            }
        /// <summary>
        /// Ignores the component and returns the value stored in this descriptor.
        /// </summary>
        public override object GetValue(object component)
            {
            return m_value;
            }
        public override bool IsReadOnly
            {
            get { return false; }
           }
        public override Type PropertyType
            {
            get { return m_type; }
            }
        public override void ResetValue(object component)
            {
            // Reached only if a caller skips CanResetValue, which always returns false.
            throw new Exception("The method or operation is not implemented.");
            }
        /// <summary>
        /// Only the stored value changes; the component passed in is not modified.
        /// </summary>
        public override void SetValue(object component, object value)
            {
            m_value = value;
            }
        public override bool ShouldSerializeValue(object component)
            {
            return false;
            }
        #endregion Abstract PropertyDescriptor Override Methods

        #region Public Overrides
        /// <summary>
        /// Gets a TypeConverter used to display the property value as a string.
        /// </summary>
        public override TypeConverter Converter
            {
            get
                {
                return m_converter;
                }
            }

        /// <summary>
        /// Returns the InplaceTypeEditor used for editing the property value.
        /// </summary>
        /// <param name="editorBaseType">
        /// Defines what editor the caller is requesting. The editor returned must be
        /// based on the specified type.
        /// Return null if the desired editor is not supported.
        /// </param>
        public override object GetEditor(Type editorBaseType)
            {
            // Only requests for UITypeEditor get the supplied editor; other editor types fall back
            // to the base lookup.
            if (editorBaseType == typeof(UITypeEditor))
                {
                return m_editor;
                }

            return base.GetEditor(editorBaseType);
            }
        #endregion Public Overrides

        #region Private Data
        private Type m_type;
        private TypeConverter m_converter;
        private UITypeEditor m_editor;
        private object m_value;
        #endregion Private Data
        }//class end
    }//namespace end
