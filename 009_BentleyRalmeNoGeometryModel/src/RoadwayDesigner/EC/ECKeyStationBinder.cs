/*
 * Registers the KeyStation ECClass with the lightweight EC layer, deriving it from the entity
 * binder's class and creating instances through KeyStation.Create. The Class getter builds the
 * class once. It attaches dirty-checking delegates and holder delegates that link a KeyStation to
 * its corridor rule and its key station rule. The nested SnapShot records two touch counters, so
 * ordinary change detection and presentation synchronization are judged separately.
 */
using Bentley.RalmeNo;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Objects.ECDataBinder;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.ModelSpaceData;
using Bentley.RalmeNo.Geometry.Kernel;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Geometry.ParametricCell.Handles;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
	/// <summary>
	/// This class is used by RalmeNo code to create a lightweight class to provide runtime metadata for
	/// ECKeyStationBinder, which is used to construct and read instances of the ECSchema class as they
	/// are stored in DgnElements.
	/// </summary>
	internal class ECKeyStationBinder
	{
        /// <summary>
        /// The cached lightweight class stays null until Class is first read.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        private const string CLASS_KeyStation = "KeyStation";

        /// <summary>
        /// Captures both touch counters of the KeyStation; the cast throws if obj is not a
        /// KeyStation.
        /// </summary>
        private static ObjectSnapShot GetSnapShot(object obj)
        {
            KeyStation ent = (KeyStation)obj;

            return new SnapShot(ent);
        }

        private static void CopyContent(object targetObject, object sourceObject)
        {
        }

        static void Dispose(object obj)
        {

        }


        /// <summary>
        /// Builds and caches the class on first access; later calls return the same instance.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    #region Lightweight Class Construction
                    m_class = ModelLightweightClass.Create(
                        CLASS_KeyStation,
                        ECClassBinder<Bentley.RalmeNo.Model.EC.ECEntityBinder>.Class,
                        true,
                        delegate { return KeyStation.Create(); }
                        );

                    ECHelpers.SetClassIsGraphicAttribute(m_class);

                    m_class.SetDirtyCheckingDelegates(
                        new GetSnapshotDelegate(GetSnapShot),
                        new SynchronizeInstanceDelegate(CopyContent),
                        new DisposeDelegate(Dispose));

                    m_class.SetObjectHolderDelegates(
                        SetObjectHolder,
                        GetObjectHolder);
                    #endregion
                }

                return m_class;
            }
        }

        /// <summary>
        /// Returns the holder for the relationship name whatever the direction, or null for any
        /// other name; value stays null and serves only as that fallback.
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder value = null;

            switch(relation.RelationshipClass.Name)
            {
                case "CorridorRule__KeyStation":
                    return ((KeyStation)instance).CorridorRuleHolder;
                case "KeyStation__KeyStationRule":
                    return ((KeyStation)instance).KeyStationRuleHolder;
                default:
                    break;
            }

            return value;
        }

        /// <summary>
        /// Stores the holder in the field matching the relationship name; unknown names leave the
        /// KeyStation unchanged.
        /// </summary>
        static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "CorridorRule__KeyStation":
                    ((KeyStation)instance).CorridorRuleHolder = holder;
                    break;
                case "KeyStation__KeyStationRule":
                    ((KeyStation)instance).KeyStationRuleHolder = holder;
                    break;
                default:
                    break;
            }            
        }

        /// <summary>
        /// Snapshot of TouchCount and TouchForPersistenceOnlyCount taken at capture time.
        /// </summary>
        private class SnapShot : ObjectSnapShot
        {
            private int m_touchCount;
            private int m_touchForPersistenceOnlyCount;

            public SnapShot(KeyStation ent)
            {
                m_touchCount = ent.TouchCount;
                m_touchForPersistenceOnlyCount = ent.TouchForPersistenceOnlyCount;
            }

            /// <summary>
            /// Only TouchCount decides ordinary change, so a change in the persistence-only counter
            /// alone returns false here.
            /// </summary>
            public override bool IsDifferent(object obj)
            {
                KeyStation ent = (KeyStation)obj;
                if (m_touchCount != ent.TouchCount)
                    return true;

                return false;
            }

            /// <summary>
            /// Reports a change if the base check does or if the persistence-only counter moved;
            /// for example, captured 2 and current 3 returns true even when TouchCount is
            /// unchanged.
            /// </summary>
            public override bool IsDifferentForPresentationSynchronization(object obj)
            {
                if (base.IsDifferentForPresentationSynchronization(obj))
                    return true;

                KeyStation ent = (KeyStation)obj;
                if (m_touchForPersistenceOnlyCount != ent.TouchForPersistenceOnlyCount)
                    return true;

                return false;
            }

            /// <summary>
            /// Restores TouchCount alone; the persistence-only counter keeps its current value.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
            {
                KeyStation ent = (KeyStation)obj;

                ent.TouchCount = m_touchCount;
            }
        }
    }
}
