/*
 * Describes one state entry in the shape XmlSerializer reads and writes. name, set and key map to
 * XML attributes, and the six string properties map to child elements of the same names.
 */
using System;
using System.Xml.Serialization;

namespace BelneVel
{
    #region State
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace = "", IsNullable = false)]
    public partial class State
    {

        /// <summary>
        /// The string fields have no default, so a missing child element leaves its property null
        /// after deserialization.
        /// </summary>
        private string lineColorField;

        private string lineTypeField;

        private string lineWeightField;

        private string postLayerField;

        private string panelLayerField;

        private string payItemDefaultField;

        private string nameField;

        /// <summary>
        /// XmlSerializer reads this from the set attribute as an XML boolean, which accepts "true",
        /// "false", "1" and "0"; other text such as "True" fails deserialization.
        /// </summary>
        private bool setField;

        /// <summary>
        /// A byte, so the key attribute must be a whole number from 0 to 255; a larger or negative
        /// value fails deserialization.
        /// </summary>
        private byte keyField;

        public string LineColor
        {
            get
            {
                return this.lineColorField;
            }
            set
            {
                this.lineColorField = value;
            }
        }

        public string LineType
        {
            get
            {
                return this.lineTypeField;
            }
            set
            {
                this.lineTypeField = value;
            }
        }

        public string LineWeight
        {
            get
            {
                return this.lineWeightField;
            }
            set
            {
                this.lineWeightField = value;
            }
        }

        public string PostLayer
        {
            get
            {
                return this.postLayerField;
            }
            set
            {
                this.postLayerField = value;
            }
        }

        public string PanelLayer
        {
            get
            {
                return this.panelLayerField;
            }
            set
            {
                this.panelLayerField = value;
            }
        }

        public string PayItemDefault
        {
            get
            {
                return this.payItemDefaultField;
            }
            set
            {
                this.payItemDefaultField = value;
            }
        }

        /// <summary>
        /// Because of XmlAttribute, this property is written as an attribute named exactly "name"
        /// rather than as a child element.
        /// </summary>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public bool set
        {
            get
            {
                return this.setField;
            }
            set
            {
                this.setField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public byte key
        {
            get
            {
                return this.keyField;
            }
            set
            {
                this.keyField = value;
            }
        }
    }
    #endregion
}
