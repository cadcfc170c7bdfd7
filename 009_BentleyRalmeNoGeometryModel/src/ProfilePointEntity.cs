/*
 * Point entity with no behaviour of its own beyond PointEntity2d: its factories build either an
 * empty instance, without a new sync id, or one at given coordinates.
 */
using Bentley.Exceptions;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Plugin;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// ProfilePointEntity represents an IP or a VPI.
    /// </summary>
    public class ProfilePointEntity : PointEntity2d
        {
        protected ProfilePointEntity () : base (assignNewSyncId: false)
            {
            }

        internal static ProfilePointEntity Create ()
            {
            return new ProfilePointEntity ();
            }

        protected ProfilePointEntity (bool assignNewSyncId) : base (assignNewSyncId: assignNewSyncId)
            {
            }

        /// <summary>
        /// Coordinates go straight to the base constructor without any projection or snapping.
        /// </summary>
        protected ProfilePointEntity (DPoint3d coordinates) : base(coordinates)
            {
            } 

        internal static ProfilePointEntity Create (DPoint3d coordinates)
            {
            ProfilePointEntity input = new ProfilePointEntity (coordinates);

            return input;
            }
        }
    }
