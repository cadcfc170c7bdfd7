using System;

namespace Bentley.RalmeNo.LinearGeometry
{
    using System;
    using Bentley.GeometryNET;
    using Bentley.Cif.LinearGeometry;

    /// <summary>
    /// Represents line element with three dimensional points in global coordinate space.
    /// </summary>
    public partial class Line3d : ProfiledElement, IReversible
    {

        /// <summary>
        /// The KeepAlive call keeps this wrapper reachable until the native pointer has been read,
        /// so a finalizer cannot release the native element in between.
        /// </summary>
        unsafe IBcLinearLine3d* GetUnmanaged() { IBcLinearLine3d* ret = (IBcLinearLine3d*)getBcLinearEl(); GC.KeepAlive(this); return ret; }

        /// <summary>
        /// Visitor design pattern.
        /// </summary>
        /// <param name="visitor">Visiting object.</param>
        public override void Accept(LinearElementVisitor visitor)
        {
            // Double dispatch: the visitor's Visit overload for Line3d is chosen from the static
            // type of this.
            visitor.Visit(this);
        }
    }
}
