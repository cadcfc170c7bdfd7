/*
 * Status message entity that carries an application ID, an object name, short and long
 * descriptions, a numeric error ID, a clearable flag and a category held through an object holder.
 * Instances come from the internal Create factory, which leaves every string empty. They can also
 * come from the constructors, where the five-argument form chains to the four-argument one and
 * then sets the error ID.
 */
using System;
using System.ComponentModel;
using Bentley.RalmeNo.Utilities;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
   public class ObjectStatus : Entity
    {
        /// <summary>
        /// Stays 0 unless the five-argument constructor or the ErrorID setter sets it.
        /// </summary>
        private UInt32 m_errorID;
        private bool m_clearable;
        private string m_objectName = "";
        private string m_applicationID = "";
        private string m_description = "";
        private string m_shortDescription = "";
        /// <summary>
        /// Created empty, so Category reads null until a reference is assigned; CategoryHolder can
        /// replace the holder itself.
        /// </summary>
        private IObjectHolder m_categoryHolder = new ObjectHolder();

        #region public Methods
        protected ObjectStatus() : base()
        {
        }
        /// <summary>
        /// Uses the protected parameterless constructor, so the strings stay empty rather than null
        /// and no category is set.
        /// </summary>
        internal static ObjectStatus Create()
        {
            return new ObjectStatus();
        }

        internal ObjectStatus(string applicationID, string objectName, string shortDescription, string description, UInt32 errorID) :
            this(applicationID, objectName, shortDescription, description)
        {
            m_errorID = errorID;
        }

        /// <summary>
        /// Stores the arguments as given, so a null argument replaces the empty-string default with
        /// null.
        /// </summary>
        public ObjectStatus(string applicationID, string objectName, string shortDescription, string description)
            : base()
        {
            m_applicationID = applicationID;
            m_objectName = objectName;
            m_shortDescription = shortDescription;
            m_description = description;
        }

        [Description("Category of the ObjectStatus."),
        Category("RalmeNo")]
        public string ObjectName
        {
            get
            {
                return m_objectName;
            }
            set
            {
                m_objectName = value;
            }
        }

        [Description("Category of the ObjectStatus."),
        Category("RalmeNo")]
        public string ShortDescription
        {
            get
            {
                return m_shortDescription;
            }
            set
            {
                m_shortDescription = value;
            }
        }

        [Description("Category of the ObjectStatus."),
        Category("RalmeNo")]
        public string Description
        {
            get
            {
                return m_description;
            }
            set
            {
                m_description = value;
            }
        }

        [Description("Category of the ObjectStatus."),
        Category("RalmeNo")]
        public string ApplicationID
        {
            get
            {
                return m_applicationID;
            }
            set
            {
                m_applicationID = value;
            }
        }

        [Description("Category of the ObjectStatus."),
        Category("RalmeNo")]
        public UInt32 ErrorID
        {
            get
            {
                return m_errorID;
            }
            set
            {
                m_errorID = value;
            }
        }

        [Description("Category of the ObjectStatus."),
        Category("RalmeNo")]
        public ObjectStatusCategory Category
        {
            get
            {
                // Returns null when the holder references nothing or an object that is not an
                // ObjectStatusCategory.
                return m_categoryHolder.ObjectReference as ObjectStatusCategory;
            }
            // Protected, so code outside derived classes can change the category only through the
            // internal CategoryHolder.
            protected set
            {
                m_categoryHolder.ObjectReference = value;
            }
        }

        [Description("Clearable state of the ObjectStatus."),
        Category("RalmeNo")]
        public bool IsClearable
        {
            get
            {
                return m_clearable;
            }
            set
            {
                m_clearable = value;
            }
        }

        [Browsable(false)]
        internal IObjectHolder CategoryHolder
        {
            get
            {
                return m_categoryHolder;
            }
            set
            {
                m_categoryHolder = value;
            }
        }
        #endregion
    }
}
