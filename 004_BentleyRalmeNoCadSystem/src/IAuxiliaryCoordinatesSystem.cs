using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// IAuxiliaryCoordinatesSystem allows to create a custom auxiliary coordinates system.
    /// </summary>
    public interface IAuxiliaryCoordinatesSystem
        {
        /// <summary>
        /// Gets the name of the ACS. When the ACS is active, the name appears on the status
        /// bar to the left of the view number. The name is the same as the TypeName if the
        /// ACS is not saved in the dgn file.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the description shown in menus.
        /// </summary>
        string Description { get; }

        /// <summary>
        /// Gets the ACS type name.
        /// </summary>
        string TypeName { get; }

        /// <summary>
        /// Gets the axis label for a given axis (X=0, Y=1, Z=2).
        /// </summary>
        /// <param name="axis">A value 0,1 or 2. 0:X, 1:Y, 2:Z.</param>
        /// <returns>The label for requested axis.</returns>
        string GetAxisLabel (int axis);

        /// <summary>
        /// Returns the origin of the system in the working design file coordinates.
        /// </summary>
        /// <param name="origin">The coordinates of the origin point.</param>
        /// <returns>The coordinates of the origin point.</returns>
        DPoint3d GetOrigin (DPoint3d origin);

        /// <summary>
        /// Returns the rotation for the current ACS.
        /// </summary>
        /// <param name="matrix">The type of rotation, such as DGNCS, VIEWCS, ..., or ACS.</param>
        /// <returns>The rotation matrix.</returns>
        DMatrix3d GetRotation (DMatrix3d matrix);

        /// <summary>
        /// Returns the rotation for the specified position in working design file coordinates.
        /// For most auxiliary coordinates systems, there is no position dependency, so the
        /// rotation is straightforward.  However, some systems have a position dependency and
        /// this method provides the ability to have the auxiliary coordinate system according
        /// to an arbitrary position in working design file coordinates.
        /// </summary>
        /// <param name="matrix">The type of rotation, such as DGNCS, VIEWCS, ..., or ACS.</param>
        /// <param name="position">The position in working design file coordinates.</param>
        /// <returns>The rotation matrix.</returns>
        DMatrix3d GetRotation (DMatrix3d matrix, DPoint3d position);

        /// <summary>
        /// Converts the specified input string into a point in DGN.
        /// </summary>
        /// <param name="errorMsg">Optional container to receive error messages.</param>
        /// <param name="inString">Input string to be converted.</param>
        /// <param name="relative">Whether the converted input is relative.</param>
        /// <param name="lastPoint">The last entered point that will also used to resolve the "last" or "last point" relative position.</param>
        /// <returns>The converted point in working design file coordinates.</returns>
        DPoint3d PointFromString (ref string errorMsg, string inString, Boolean relative, DPoint3d lastPoint);

        /// <summary>
        /// Converts a point into a localized string value.
        /// </summary>
        /// <param name="errorMsg">Optional container to receive error message.</param>
        /// <param name="inPoint">Point to be converted.</param>
        /// <param name="delta">Whether the point to be converted is a relative point (deltas).</param>
        /// <param name="deltaOrigin">The point of origin for the relative point if the point is delta.</param>
        /// <returns>A formatted and localized string.</returns>
        string StringFromPoint (ref string errorMsg, DPoint3d inPoint, Boolean delta, DPoint3d deltaOrigin);

        /// <summary>
        /// Draws the grid for the given viewport.
        /// </summary>
        /// <param name="vP">The view on which the grid is to be drawn.</param>
        void DrawGrid (IViewport vP);

        /// <summary>
        /// Converts a point to the nearest point on the grid and returns the result.
        /// </summary>
        /// <param name="vP">The viewport from where to find the grid on which to base point conversion.</param>
        /// <param name="point">The point to be converted.</param>
        /// <returns>The converted point.</returns>
        DPoint3d PointToGrid (IViewport vP, DPoint3d point);
        }
    }
