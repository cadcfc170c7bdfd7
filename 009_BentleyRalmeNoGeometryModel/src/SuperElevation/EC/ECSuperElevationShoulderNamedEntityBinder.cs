/*
 * Builds, on first use, the lightweight EC class for SuperElevationShoulderNamedEntity objects,
 * derived from the class returned by ECSuperElevationNamedEntityBinder.Class, with instances made
 * by CreateShoulder. Change tracking compares and restores only TouchCount through the nested
 * SnapShot. The class is marked graphic and its snapshot, copy and dispose delegates are set
 * before it is cached.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
    {
    public class ECSuperElevationShoulderNamedEntityBinder
        {
        const string CLASS_SuperElevationShoulderEntity = "SuperElevationShoulderNamedEntity";

        /// <summary>
        /// Holds only the touch count taken when the snapshot is made; a restore puts back that
        /// count and nothing else.
        /// </summary>
        private class SnapShot : ObjectSnapShot
            {
            public SnapShot(SuperElevationShoulderNamedEntity ent)
                {
                m_touchCount = ent.TouchCount;
                }

            public override bool IsDifferent(object obj)
                {
                SuperElevationShoulderNamedEntity ent = (SuperElevationShoulderNamedEntity)obj;
                return(m_touchCount != ent.TouchCount);
                }

            public override void RestoreObjectFrom(object obj)
                {
                SuperElevationShoulderNamedEntity ent = (SuperElevationShoulderNamedEntity)obj;
                ent.TouchCount = this.m_touchCount;
                }

            private int m_touchCount;
            }

        static ModelLightweightClass m_class;
        /// <summary>
        /// Passed to SetDirtyCheckingDelegates below; a direct cast, so an object of another type
        /// throws InvalidCastException.
        /// </summary>
        static ObjectSnapShot GetSnapShot(object obj)
            {
            return new SnapShot((SuperElevationShoulderNamedEntity)obj);
            }

        static private void CopyContent(object targetObject, object sourceObject)
            {
            }

        static private void Dispose(object obj)
            {
            }

        private ECSuperElevationShoulderNamedEntityBinder() { }

        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Reading the parent binder's Class here builds the shared named-entity parent
                    // first, if it is not built yet.
                    m_class = ModelLightweightClass.Create<SuperElevationShoulderNamedEntity>(CLASS_SuperElevationShoulderEntity, ECSuperElevationNamedEntityBinder.Class,
                        new System.Func<SuperElevationShoulderNamedEntity>(SuperElevationShoulderNamedEntity.CreateShoulder));

                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);
                    }

                return m_class;
                }
            }
        }
    }
