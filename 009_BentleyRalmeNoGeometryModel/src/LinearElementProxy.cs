using Bentley.GeometryNET;
using Bentley.GeometryNET.Utilities;

using Bentley.RalmeNo;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects;

using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.Regression;

#pragma warning disable 1591

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Linear element proxy
    /// </summary>
    public abstract class LinearElementProxy : ElementProxyBase<LinearElement, LinearElementProxy>
    {
        /// <summary>
        /// Return element trace ID
        /// </summary>
        /// <param name="element">Element to get trace ID from</param>
        /// <returns>Element trace ID</returns>
        protected override int TraceID(Bentley.RalmeNo.LinearGeometry.LinearElement element)
        {
            return element.TraceID;
        }

        /// <summary>
        /// Check is element owned
        /// </summary>
        /// <param name="element">Element to check</param>
        /// <returns>True if the element is owned, otherwise false</returns>
        protected override bool IsOwned(Bentley.RalmeNo.LinearGeometry.LinearElement element)
        {
            return element.IsOwned;
        }

        /// <summary>
        /// Set is owned
        /// </summary>
        /// <param name="element">Element to set is owned</param>
        protected override void SetIsOwned(Bentley.RalmeNo.LinearGeometry.LinearElement element)
        {
            element.IsOwned = true;
        }

        /// <summary>
        /// Clone element for deep copy
        /// </summary>
        /// <param name="element">Element to clone</param>
        /// <returns>Cloned element</returns>
        protected override Bentley.RalmeNo.LinearGeometry.LinearElement Clone(Bentley.RalmeNo.LinearGeometry.LinearElement element)
        {
            return element.Clone();
        }

        #region Constructors
        /// <summary>
        /// Constructs a temporary proxy out of a geometric element
        /// </summary>
        /// <param name="geometry">Element</param>
        protected LinearElementProxy(Bentley.RalmeNo.LinearGeometry.LinearElement geometry)
            : base(geometry)
        {
        }

        /// <summary>
        /// Constructs a persistent proxy.
        /// </summary>
        /// <param name="isPersistent">Hint that this one is persistent</param>
        protected LinearElementProxy(bool isPersistent)
            : base(isPersistent)
        {
        }
        #endregion Constructors

        /// <summary>
        /// Encapsulate element into a light element holder
        /// </summary>
        /// <returns>Light element holder</returns>
        protected override object GetLightElementHolder(Bentley.RalmeNo.LinearGeometry.LinearElement el)
        {
            return new LightLinearElementHolder(el);
        }

        #region Linear Elements Stroking Implemenation
        /// <summary>
        /// Implementation of Get3dStrokedGeometry
        /// </summary>
        protected virtual Bentley.RalmeNo.LinearGeometry.LinearElement Get3dStrokedGeometryImpl(double chordTolerance, bool ignoreGaps = true)
        {
            // Geometry that is already a 3D line string is returned as it is, with no new
            // stroking.
            Bentley.RalmeNo.LinearGeometry.LineString3d strokedGeometry = (this.Geometry as Bentley.RalmeNo.LinearGeometry.LineString3d);
            if (null != strokedGeometry)
                return strokedGeometry;

            // Other geometry is stroked by chord into a new line string; with ignoreGaps false only
            // a complex with gaps is not stroked, and null is returned for it.
            Bentley.RalmeNo.LinearGeometry.LinearComplex complex = (this.Geometry as Bentley.RalmeNo.LinearGeometry.LinearComplex);
            if (ignoreGaps || null == complex || !complex.HasGaps())
                return Bentley.RalmeNo.LinearGeometry.LineString3d.Create1((this.Geometry.StrokeByChord(chordTolerance)).GetVertices());
            return null;
        }
        internal Bentley.RalmeNo.LinearGeometry.LinearElement Get3dStrokedGeometry(double chordTolerance, bool ignoreGaps)
        {
            return Get3dStrokedGeometryImpl(chordTolerance, ignoreGaps);
        }
        #endregion
    }

    /// <summary>
    /// Identical with the LinearElementProxy - internal implementation used in argument list of the create/update transaction 
    /// </summary>
    internal class LightLinearElementHolder : LinearElementProxy
    {
        /// <summary>
        /// The constructor marks the wrapped element as owned, just like any other temporary proxy.
        /// </summary>
        public LightLinearElementHolder(Bentley.RalmeNo.LinearGeometry.LinearElement element)
            : base(element)
        {
        }

        /// <summary>
        /// Deliberately empty: the holder never disposes its element, so the element passed in
        /// outlives the holder.
        /// </summary>
        internal override void ReleaseGeometry()
        {
        }
    }
}
