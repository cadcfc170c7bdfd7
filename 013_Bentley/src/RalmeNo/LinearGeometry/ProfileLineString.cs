using System;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Represents line string element in station-elevation space.
    /// </summary>
    public partial class ProfileLineString : ProfileElement
    {
        /// <summary>
        /// The KeepAlive call keeps this wrapper alive until the cast native pointer is returned,
        /// so its finalizer cannot run while the pointer is being obtained.
        /// </summary>
        unsafe IBcVLinearLineString* GetUnmanaged() { IBcVLinearLineString* ret = (IBcVLinearLineString*)getBcLinearEl(); GC.KeepAlive(this); return ret; }

        /// <summary>
        /// The native line string is handed straight to the base wrapper without a copy being made
        /// here.
        /// </summary>
        internal unsafe ProfileLineString(IBcVLinearLineString* bcProfileLineString) : base((IBcVLinearEl*)bcProfileLineString) { }

        /// <summary>
        /// Factory method constructs <see cref="ProfileLineString"/> from the collection of points.
        /// </summary>
        /// <param name="points">Vertices.</param>
        /// <returns><see cref="ProfileLineString"/> object or null if error occurs.</returns>
        public static ProfileLineString Create1(DPoint3d[] points)
        {
            // Forwards to CreateByPoints, so null input or too few vertices behave exactly as that
            // factory decides.
            return CreateByPoints(points);
        }
        /// <summary>
        /// Visitor design pattern.
        /// </summary>
        /// <param name="visitor">Visiting object.</param>
        public override void Accept(LinearElementVisitor visitor)
        {
            visitor.Visit(this);
        }

        /// <summary>
        /// Gets vertices of this line string.
        /// </summary>
        public override DPoint3d[] LineStringVertices { get => GetVertices(); }
    }
}
