/*
 * Lazily builds and caches the lightweight EC class "GeometricObjectStatus", derived from the
 * object status class and flagged as graphic. It adds one 3D point property for the sprite
 * location, read and written through DPoint3d delegates keyed by the property index. The
 * "GeometricSpace__GeometricObjectStatus" relationship is mapped to the status object's
 * GeometricSpaceHolder.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;


namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Class binder for GeometricObjectStatus
    /// </summary>
    public class ECGeometricObjectStatusBinder
        {
        #region --- Schema info ---

        private const string CLASS_GeometricObjectStatus = "GeometricObjectStatus";
        /// <summary>
        /// Internal, so other types in this assembly can refer to the property by the same string
        /// that registers it.
        /// </summary>
        internal const string PROP_GeometricObjectStatus_SpriteLocation = "ObjectStatus_SprintLocation";

        /// <summary>
        /// The enum value is the property data attached to the point property; it starts at 1, and
        /// the delegates' cases compare against it.
        /// </summary>
        enum PropertyIndex
            {
            SpriteLocation= 1,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if(null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<GeometricObjectStatus>(CLASS_GeometricObjectStatus, ECObjectStatusBinder.Class, GeometricObjectStatus.Create);
                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    // sprite location
                    m_class.Add(new LightweightProperty(PROP_GeometricObjectStatus_SpriteLocation, new LightweightDPoint3dType(GetDPoint3dDelegate, SetDPoint3dDelegate), PropertyIndex.SpriteLocation));
                    
                    // The setter delegate is passed first, then the getter.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Because point is an out parameter, it is set to the origin first, so an unknown index
        /// returns (0,0,0).
        /// </summary>
        private static void GetDPoint3dDelegate(out DPoint3d point, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            point = new DPoint3d(0, 0, 0);
            switch((int)propertyData)
                {
                case (int)PropertyIndex.SpriteLocation:
                    point = (instanceData as GeometricObjectStatus).SpriteLocation;
                    break;
                }
            }

        /// <summary>
        /// The stored point is rebuilt from value's X, Y and Z; indexes other than SpriteLocation
        /// are ignored.
        /// </summary>
        private static void SetDPoint3dDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, ref DPoint3d value)
            {
            switch((int)propertyData)
                {
                case (int)PropertyIndex.SpriteLocation:
                    (instanceData as GeometricObjectStatus).SpriteLocation = new DPoint3d(value.X, value.Y, value.Z);
                    break;
                }
            }

        /// <summary>
        /// Only "GeometricSpace__GeometricObjectStatus" yields a holder, whatever the direction;
        /// other relationships return null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder ret = null;
            if (relation.RelationshipClass.Name == "GeometricSpace__GeometricObjectStatus")
                ret = (instance as GeometricObjectStatus).GeometricSpaceHolder;

            return ret;
            }
        /// <summary>
        /// Holders for any other relationship are dropped without error.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name == "GeometricSpace__GeometricObjectStatus")
                (instance as GeometricObjectStatus).GeometricSpaceHolder = holder;
            }
        #endregion
        }
    }
