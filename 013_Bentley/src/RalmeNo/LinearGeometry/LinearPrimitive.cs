using Bentley.Cif.LinearGeometry;
using Bentley.RalmeNo.Common;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Base class of the primitive linear elements.
    /// </summary>
    public abstract partial class LinearPrimitive : LinearElement, IPrimitive
    {
        /// <summary>
        /// Property containing information about the type of geometric primitives within the element.
        /// </summary>
        public virtual CurveSetInfo CurveSetInfo { get; set; }

        /// <summary>
        /// Constructor for linearElP.
        /// </summary>
        /// <param name="linearElP">The native linear element.</param>
        protected unsafe LinearPrimitive(IBcLinearEl* linearElP) : base(linearElP)
        { 
        }

        /// <summary>
        /// Default constructor.
        /// </summary>
        protected LinearPrimitive()
        {
        }
    }
}
