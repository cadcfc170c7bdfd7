using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.Exceptions;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Convention ready object for a Geometric Object
    /// </summary>
    public class GeometricObjectStatus: ObjectStatus
    {
        #region protected & Private section

        protected GeometricObjectStatus() : base() { }
        private DPoint3d m_spriteLocation;
        private IObjectHolder m_geometricSpace = new ObjectHolder();

        internal static GeometricObjectStatus Create()
        {
            return new GeometricObjectStatus();
        }

        #endregion

        public GeometricObjectStatus(ObjectStatusCategory category, string applicationID, string objectName, string shortDescription, string description, DPoint3d spriteLocation, GeometricSpace geometricSpace) 
            : base(applicationID, objectName, shortDescription, description)
        {
            if (category == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("category"));

            this.m_spriteLocation = spriteLocation;
            this.GeometricSpace = geometricSpace;
            this.Category = category;
        }

        /// <summary>
        /// Gets or sets the sprite location. Note the sprite location is defined in the <see cref="Model.FeaturizedEntity">FeatureEntity</see> that this object
        /// defines the state of. Only features with this object defining the state will get its sprite location from this object, if specified. If not specified, no sprite is placed.
        /// </summary>
        public DPoint3d SpriteLocation
        {
            get { return m_spriteLocation; }
            set { m_spriteLocation = value; }
        }

        internal IObjectHolder GeometricSpaceHolder
        {
            get { return m_geometricSpace; }
            set { m_geometricSpace = value; }
        }

        /// <summary>
        /// Returns the <see cref="GeometricSpace">GeometricSpace</see> the object is defined within. Null if none has been defined yet (i.e. stand alone object).
        /// </summary>
        public GeometricSpace GeometricSpace 
        {
            get { return m_geometricSpace.ObjectReference as GeometricSpace; }
            private set { m_geometricSpace.ObjectReference = value; }
        }
    }
}
