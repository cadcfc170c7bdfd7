namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Light weight entry for handling the interest
    /// </summary>
    public class LightWeightInterestEntry
    {
        #region Construction

        /// <summary>
        /// Pairs an entity with two optional user values. Constructors that leave out a value leave
        /// it at zero.
        /// </summary>
        private Entity m_entity;
        public LightWeightInterestEntry(Entity entity)
        {
            m_entity = entity;
        }
        public LightWeightInterestEntry(Entity entity, ulong userData1)
        {
            m_entity = entity;
            m_userData1 = userData1;
        }
        public LightWeightInterestEntry(Entity entity, ulong userData1, short userData2)
        {
            m_entity = entity;
            m_userData1 = userData1;
            m_userData2 = userData2;
        }

        #endregion

        #region User Data

        /// <summary>
        /// The linked Entity
        /// </summary>
        public Entity Entity
        {
            get { return m_entity; }
            set { m_entity = value; }
        }

        private ulong m_userData1;
        /// <summary>
        /// An unsigned 64 bit integer user data
        /// </summary>
        public ulong UserData1
        {
            get { return m_userData1; }
            set { m_userData1 = value; }
        }
        private short m_userData2;
        /// <summary>
        /// A signed 16 bit integer user data
        /// </summary>
        public short UserData2
        {
            get { return m_userData2; }
            set { m_userData2 = value; }
        }

        #endregion

    }
}
