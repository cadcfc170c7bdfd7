/*
 * Holds a point's position and rotation behind a replaceable PointProxy. Both constructors start
 * with a LightPointHolder, AssignGeometryProxy can swap it, and Coordinates, Rotation and
 * Transform all go through whichever proxy is current. Two counters record Touch and
 * TouchForPersistenceOnly calls.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
    {
    public abstract class PointEntity : PointFeaturizedEntity
        {
        protected PointProxy m_geometryProxy;
        private int m_touchCount;
        private int m_touchForPersistenceOnlyCount;
        private uint m_customPointProviderId;

        protected PointEntity ( DPoint3d coordinates, double rotation = 0 )
            : base ( true)
            {
            m_geometryProxy = new LightPointHolder ( coordinates, rotation );
            GeometryClass = GeometryClass.InternalConstruction;
            }

        protected PointEntity ( bool assignNewSyncId )
            : base ( assignNewSyncId )
            {
            m_geometryProxy = new LightPointHolder ();
            GeometryClass = GeometryClass.InternalConstruction;
            }
        /// <summary>
        /// Null when the civil attribute is not required. With the new driving-rule link it is
        /// DrivingRule cast to BasePointEntity2dRule, which is null for any other type; otherwise
        /// it is the affecting rule of that type.
        /// </summary>
        public override BaseGeometricRule GeometricRule
            {
            get
                {
                if ( RequiresCivilAttribute == false )
                    return null;

                if (UseNewDrivingRuleLink == true)
                    return DrivingRule as BasePointEntity2dRule;

                return GetAffectingRule<BasePointEntity2dRule> ();
                }
            }

        public DPoint3d Coordinates
            {
            get { return m_geometryProxy.GetCoordinates (); }
            set { m_geometryProxy.SetCoordinates ( value ); }
            }

        public virtual double Rotation
            {
            get
                {
                return m_geometryProxy.Rotation;
                }
            set
                {
                m_geometryProxy.Rotation = value;
                }
            }

        /// <summary>
        /// Replaces the proxy outright, so later reads and writes of Coordinates and Rotation use
        /// the new one.
        /// </summary>
        internal void AssignGeometryProxy ( PointProxy geometryProxy )
            {
            m_geometryProxy = geometryProxy;
            }


        /// <summary>
        /// Only the position is transformed and Rotation is left as it is. The value is read,
        /// transformed and written back through the setter, so the proxy is updated.
        /// </summary>
        public override void Transform ( DTransform3d transform )
            {
            var pt = Coordinates;
            transform.MultiplyInPlace ( ref pt );
            Coordinates = pt;
            }

        public uint CustomPointProviderId
            {
            get { return m_customPointProviderId; }
            set { m_customPointProviderId = value; }
            }

        /// <summary>
        /// Each call adds one, and TouchCount can read or reset the count.
        /// </summary>
        public void Touch ()
            {
            ++m_touchCount;
            }

        internal void TouchForPersistenceOnly ()
            {
            ++m_touchForPersistenceOnlyCount;
            }

        internal int TouchCount
            {
            get { return m_touchCount; }
            set { m_touchCount = value; }
            }

        internal int TouchForPersistenceOnlyCount
            {
            get { return m_touchForPersistenceOnlyCount; }
            set { m_touchForPersistenceOnlyCount = value; }
            }

        }
    }
