namespace Bentley.RalmeNo.Objects.Presentation
{
    #region Using

    using System;
    using Bentley.ECObjects.Schema;

    #endregion

    /// <summary>
    /// Resource Id Key
    /// </summary>
    internal class ECClassKey
    {
        /// <summary>
        /// Name of the EC class.
        /// </summary>
        private string m_className;         // 31 max
        private string m_schemaName;  // 31 max

        /// <summary>
        /// Create a EntityClassKey out of an EntityClass
        /// </summary>
        /// <param name="ecClass"></param>
        public ECClassKey(IECClass ecClass)
        {
            m_className = ecClass.Name;
            m_schemaName = ecClass.Schema.Name;
        }

        /// <summary>
        /// Return the key
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // The two names are joined without a separator, so different class and schema pairs
            // can give the same text, and so the same hash; Equals still compares both fields
            // separately.
            return m_className + m_schemaName;
        }

        /// <summary>
        /// Return true if the specified object is equal to the current
        /// object.
        /// </summary>
        /// <param name="obj">Object to compare with</param>
        /// <returns>true on equality</returns>
        public override bool Equals(object obj)
        {
            // An exact type match is required, so a subclass instance never equals this one.
            if (obj == null || this.GetType() != obj.GetType())
                return false;

            ECClassKey rhs = obj as ECClassKey;   // visual studio 2003, so no dynamic case

            return (m_className == rhs.m_className &&
                     m_schemaName == rhs.m_schemaName);
        }

        /// <summary>
        /// Returns the hash code for this object.
        /// </summary>
        /// <returns>The hash code of this object.</returns>
        public override int GetHashCode()
        {
            // Uses the same joined text as ToString, so equal keys always hash alike.
            return this.ToString().GetHashCode();
        }
    }
}
