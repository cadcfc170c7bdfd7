/*
 * Builds, on first use, the lightweight EC class for SuperElevationControlLineNamedEntity objects,
 * derived from the class returned by ECSuperElevationNamedEntityBinder.Class, with new instances
 * made by CreateControlLine. Change tracking for these entities rests only on TouchCount:
 * GetSnapShot records it, the nested SnapShot compares it to the live entity, and restoring writes
 * it back. The Class getter is the only way in, and it marks the class as graphic and registers
 * the snapshot, copy and dispose delegates before returning it.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
    {
    public class ECSuperElevationControlLineNamedEntityBinder
        {
        const string CLASS_SuperElevationControlLineEntity = "SuperElevationControlLineNamedEntity";

        /// <summary>
        /// Captures only the touch count, so any change that leaves TouchCount unchanged is not
        /// seen as a difference and is not undone by a restore.
        /// </summary>
        private class SnapShot : ObjectSnapShot
            {
            public SnapShot(SuperElevationControlLineNamedEntity ent)
                {
                m_touchCount = ent.TouchCount;
                }

            public override bool IsDifferent(object obj)
                {
                // A direct cast, so passing any other type throws InvalidCastException rather than
                // reporting a difference.
                SuperElevationControlLineNamedEntity ent = (SuperElevationControlLineNamedEntity)obj;
                return (m_touchCount != ent.TouchCount);
                }

            public override void RestoreObjectFrom(object obj)
                {
                SuperElevationControlLineNamedEntity ent = (SuperElevationControlLineNamedEntity)obj;
                ent.TouchCount = this.m_touchCount ;
                }

            private int m_touchCount;
            }

        static ModelLightweightClass m_class;
        /// <summary>
        /// Registered below as the snapshot factory; the cast fails if the lightweight class hands
        /// it an object of another type.
        /// </summary>
        static ObjectSnapShot GetSnapShot(object obj)
            {
            return new SnapShot((SuperElevationControlLineNamedEntity)obj);
            }

        static private void CopyContent(object targetObject, object sourceObject)
            {
            }

        static private void Dispose(object obj)
            {
            }

        /// <summary>
        /// No instances are made; everything goes through the static Class property.
        /// </summary>
        private ECSuperElevationControlLineNamedEntityBinder() { }

        public static ModelLightweightClass Class
            {
            get
                {
                // Built once and cached, so later reads return the same class with its delegates
                // already set.
                if (m_class == null)
                    {
                    // Reading the parent binder's Class here forces that parent class to be built
                    // before this one.
                    m_class = ModelLightweightClass.Create<SuperElevationControlLineNamedEntity>(CLASS_SuperElevationControlLineEntity, ECSuperElevationNamedEntityBinder.Class,
                        new System.Func<SuperElevationControlLineNamedEntity>(SuperElevationControlLineNamedEntity.CreateControlLine));

                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);
                    }

                return m_class;
                }
            }
        }
    }
