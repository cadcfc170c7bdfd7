/*
 * Supplies six fixed view orientation matrices and classifies an arbitrary rotation against them.
 * CheckViewRotationType reads the input's Z row once and compares it with the Z row of each named
 * matrix in a fixed order: Top, Left, Right, Front, Back, Bottom. The first match within Tolerance
 * decides the result, and no match gives None. The X and Y rows are never compared.
 */
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    public sealed class Rotations
        {
        /// <summary>
        /// Public, static and writable, so changing it affects every later CheckViewRotationType
        /// call in the process.
        /// </summary>
        static public double Tolerance = 0.00001;
        private Rotations () { }
        /// <summary>
        /// Each orientation getter builds a new matrix on every read instead of returning a shared
        /// instance.
        /// </summary>
        static public DMatrix3d Top
            {
            get { return new DMatrix3d ( 1, 0, 0, 0, 1, 0, 0, 0, 1 ); }
            }

        static public DMatrix3d Right
            {
            get { return new DMatrix3d ( 0, 1, 0, 0, 0, 1, 1, 0, 0 ); }
            }

        static public DMatrix3d Left
            {
            get { return new DMatrix3d ( 0, -1, 0, 0, 0, 1, -1, 0, 0 ); }
            }

        static public DMatrix3d Front
            {
            get { return new DMatrix3d ( 1, 0, 0, 0, 0, 1, 0, -1, 0 ); }
            }

        static public DMatrix3d Back
            {
            get { return new DMatrix3d ( -1, 0, 0, 0, 0, 1, 0, 1, 0 ); }
            }

        static public DMatrix3d Bottom
            {
            get { return new DMatrix3d ( 1, 0, 0, 0, -1, 0, 0, 0, -1 ); }
            }

        public static ViewRotationType CheckViewRotationType ( DMatrix3d input )
            {
            // only compare the Z vectors because there are lines that are overdetermined if there weren't picked at
            // either their start or end point, and for which thus can derive any orientation from that 
            DVector3d rowzOfInput = input.RowZ;

            // Example: a matrix with Top's Z row but spun about Z still returns Top, because the
            // in-plane rows are ignored.
            if ( Rotations.Top.RowZ.IsWithinTolerance ( rowzOfInput, Rotations.Tolerance ) )
                return ViewRotationType.Top;
            if ( Rotations.Left.RowZ.IsWithinTolerance ( rowzOfInput, Rotations.Tolerance ) )
                return ViewRotationType.Left;
            if ( Rotations.Right.RowZ.IsWithinTolerance ( rowzOfInput, Rotations.Tolerance ) )
                return ViewRotationType.Right;
            if ( Rotations.Front.RowZ.IsWithinTolerance ( rowzOfInput, Rotations.Tolerance ) )
                return ViewRotationType.Front;
            if ( Rotations.Back.RowZ.IsWithinTolerance ( rowzOfInput, Rotations.Tolerance ) )
                return ViewRotationType.Back;
            if ( Rotations.Bottom.RowZ.IsWithinTolerance ( rowzOfInput, Rotations.Tolerance ) )
                return ViewRotationType.Bottom;

            // Oblique or tilted views, and any Z row outside the tolerance of all six, end up
            // here.
            return ViewRotationType.None;
            }
        }
    }
