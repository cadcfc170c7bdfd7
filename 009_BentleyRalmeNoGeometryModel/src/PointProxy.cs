using System;
using Bentley.GeometryNET;

using Bentley.RalmeNo;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A proxy for a point.
    /// </summary>
    #pragma warning disable CS0660 // Type defines operator == or operator != but does not override Object.Equals(object o)
    #pragma warning disable CS0661 // Type defines operator == or operator != but does not override Object.GetHashCode()
    public abstract class PointProxy : IClonableForDeepCopy
    {
        #region Coordinates area
        /// <summary>
        /// Gets the coordinate data.
        /// </summary>
        /// <returns></returns>
        public abstract DPoint3d GetCoordinates();

        /// <summary>
        /// Sets the coordinate form of the object.
        /// </summary>
        /// <param name="coordinates"></param>
        public abstract void SetCoordinates(DPoint3d coordinates);
        #endregion

        /// <summary>
        /// Rotation is part of what a deep copy carries, together with the coordinates.
        /// </summary>
        public abstract double Rotation
        {
            get;
            set;
        }
        #region Clone 
        /// <summary>
        /// Return coordinates and rotation in order to encapsulate them in a light point holder
        /// </summary>
        /// <returns>Entity coordinates and rotation</returns>
        object IClonableForDeepCopy.GetCloneForDeepCopy()
        {
            // The deep copy takes coordinates and rotation as values, so later changes to this
            // point do not reach the copy.
            return new LightPointHolder(this.GetCoordinates(), this.Rotation);
        }
        #endregion
    }




}
