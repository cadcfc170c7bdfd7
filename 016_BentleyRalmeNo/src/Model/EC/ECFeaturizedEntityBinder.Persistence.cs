using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model.EC
{
    public partial class ECFeaturizedEntityBinder
    {
        /// <summary>
        /// The part of a featurized entity's snapshot its own class keeps: its synchronization id and whether it needs the
        /// civil handler. The derived binders' snapshots add their classes' values.
        /// </summary>
        public abstract class SnapShot : ObjectSnapShot
        {
            private readonly SyncId m_syncId;
            private readonly bool m_requiresCivilHandler;

            protected SnapShot(FeaturizedEntity ent)
            {
                m_syncId = ent.SyncId;
                m_requiresCivilHandler = ent.RequiresCivilHandler;
            }

            public override bool IsDifferent(object obj)
            {
                FeaturizedEntity ent = (FeaturizedEntity)obj;
                return !Equals(m_syncId, ent.SyncId) || m_requiresCivilHandler != ent.RequiresCivilHandler;
            }

            public override void RestoreObjectFrom(object obj)
            {
                FeaturizedEntity ent = (FeaturizedEntity)obj;
                if (!Equals(m_syncId, ent.SyncId) && m_syncId != null)
                    ent.SetSyncId(m_syncId);
                ent.RequiresCivilHandler = m_requiresCivilHandler;
            }
        }

        /// <summary>
        /// What a featurized entity carries to another store: whether it needs the civil handler, its synchronization id
        /// and its custom properties (item types and attributes).
        /// </summary>
        public class FeaturizedEntityPersistenceBag : PersistenceBag
        {
            private readonly bool m_requiresCivilHandler;
            private readonly SyncId m_syncId;
            protected CustomPropertiesProxy m_customProperties;

            public FeaturizedEntityPersistenceBag(bool requiresCivilHandler, SyncId id, CustomPropertiesProxy customProperties)
            {
                m_requiresCivilHandler = requiresCivilHandler;
                m_syncId = id;
                m_customProperties = customProperties;
            }

            protected FeaturizedEntityPersistenceBag(FeaturizedEntity ent)
                : this(ent.RequiresCivilHandler, ent.SyncId, ent.CustomPropertiesProxy)
            {
            }

            public bool RequiresCivilHandler { get { return m_requiresCivilHandler; } }

            public SyncId SyncId { get { return m_syncId; } }

            /// <summary>Gives the entity the bag's values.</summary>
            public void AssignTo(FeaturizedEntity ent)
            {
                ent.RequiresCivilHandler = m_requiresCivilHandler;
                if (m_syncId != null && !Equals(m_syncId, ent.SyncId))
                    ent.SetSyncId(m_syncId);
                if (m_customProperties != null)
                    ent.SetCustomPropertiesProxy(m_customProperties);
            }
        }
    }
}
