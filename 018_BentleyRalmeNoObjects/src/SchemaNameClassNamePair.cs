using Bentley.ECObjects;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// This class is primarily meant to be used as a HashTable key where
    /// we want to replicate the behaviour of IECClass.Name is not unique
    /// (which will be messy). Thus the Key will be based off the
    /// Schema Name and the Class Name.
    /// </summary>
    public class SchemaNameClassNamePair
    {
        /// <summary>
        /// The empty defaults make the private constructor yield the None pair.
        /// </summary>
        private string  m_className = string.Empty;
        private string  m_schemaName = string.Empty;

        private SchemaNameClassNamePair()
        {
        }

        public static bool operator == (SchemaNameClassNamePair a, SchemaNameClassNamePair b)
        {
            // The object casts compare references and avoid calling this operator recursively.
            if ((object)a == (object)b)
                return true;

            if (((object)a == null) || ((object)b == null))
                return false;

            return (a.m_className == b.m_className) && (a.m_schemaName == b.m_schemaName);
        }

        public static bool operator != (SchemaNameClassNamePair a, SchemaNameClassNamePair b)
        {
            return !(a == b);
        }

        /// <summary>
        /// Overridden equals operation.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            // Passing a non-pair object throws here, while null returns false.
            SchemaNameClassNamePair equalTest = (SchemaNameClassNamePair)obj;

            if (equalTest == null)
                return false;

            return (m_className == equalTest.m_className) && (m_schemaName == equalTest.m_schemaName);
        }

        /// <summary>
        /// There should only be one non-static instance of a SchemaNameClassNamePair object for a given
        /// SchemaName/ClassName combination.
        /// </summary>
        /// <param name="className"></param>
        /// <param name="schemaName"></param>

        public SchemaNameClassNamePair(string schemaName, string className)
        {
            // Neither name may be null, because GetHashCode calls methods on both.
            m_schemaName = schemaName;
            m_className = className;
        }

        /// <summary>
        /// There should only be one non-static instance of a SchemaNameClassNamePair object for a given
        /// IECClass 
        /// </summary>
        /// <param name="ecClass"></param>
        public SchemaNameClassNamePair(IECClass ecClass)
        {
            m_className = string.Empty;
            m_schemaName = string.Empty;
            // A null class, or a class without a schema, gives the None pair.
            if (null != ecClass && null != ecClass.Schema)
            {
                m_className = ecClass.Name;
                m_schemaName = ecClass.Schema.Name;
            }
        }

        public string ClassName
        {
            get { return m_className; }
        }

        public string SchemaName
        {
            get { return m_schemaName; }
        }

        /// <summary>
        /// return true if this pair is the NONE value.
        /// </summary>
        public bool IsNone
        {
            get { return string.IsNullOrEmpty(m_schemaName) && string.IsNullOrEmpty(m_className); }
        }

        /// <summary>
        /// Do not use None, rather us the IsNone property.
        /// </summary>
        public static SchemaNameClassNamePair None
        {
            // Each call builds a new instance, so compare by value, never by reference.
            get { return new SchemaNameClassNamePair(); }
        }

        /// <summary>
        /// Override for GetHashCode(). Needed for using the list as a dictionary key.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Summing the hashes gives swapped schema and class names the same hash, though the
            // pairs are not equal.
            return m_schemaName.GetHashCode() + m_className.GetHashCode();
        }
    }
}
