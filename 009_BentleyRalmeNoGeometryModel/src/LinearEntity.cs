using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Encapsulates the return of CivilMVC_Clip. If status is error, the ClippedElement is Null.
    /// </summary>
    public class ClippingResult
        {
        private ClippingStatus m_status;
        private LinearElement m_clippedElement;

        /// <summary>
        /// Initializes a new instance of the <see cref="ClippingResult" /> class.
        /// </summary>
        public ClippingResult ()
            {
            // A new result starts as SUCCESS with no element; a caller that sets an error status
            // should leave ClippedElement null.
            m_clippedElement = null;
            m_status = ClippingStatus.SUCCESS;
            }

        /// <summary>
        /// Gets or sets the clipped element.
        /// </summary>
        public LinearElement ClippedElement
            {
            get { return m_clippedElement; }
            set { m_clippedElement = value; }
            }

        /// <summary>
        /// Gets or sets the status.
        /// </summary>
        public ClippingStatus Status
            {
            get { return m_status; }
            set { m_status = value; }
            }
        }

    /// <summary>
    /// Incremental Linear Clipping to help clients with intermediate values when applying
    /// multiple MVCs or BVCs to a linear.
    /// </summary>
    public abstract class IncrementalLinearClipper
        {
        /// <summary>
        /// Each call clips the current intermediate result, so several boundaries can be applied
        /// one after another.
        /// </summary>
        public abstract void Clip (CurveVector cvBoundaries, LinearEntityClippingMethod clipMethod);

        /// <summary>
        /// Boolean against Surface entities object don't have a 2D representation
        /// Minic of Clip's not valid for nonimplementing derived classes
        /// </summary>
        /// <param name="meshEntSet"></param>
        /// <param name="clipMethod"></param>
        public abstract void Boolean (SurfaceEntityNameSet meshEntSet, LinearEntityClippingMethod clipMethod);

        public abstract ClippingResult GetClippingResult ();
        public abstract ClippingResult GetBooleanResult ();
        public abstract void AssignResultToLinearEntity (LinearEntity linearEntity);
        }

    #region LinearEntity classes

    /// <summary>
    /// Public base class for linear entities.
    /// </summary>
    public abstract class LinearEntity : GeometricEntity, IDumpable
        {
        private LinearElementProxy m_geometryProxy;

        #region Internal methods

        /// <summary>
        /// This is internal and abstract, so only classes in this assembly can derive from
        /// LinearEntity.
        /// </summary>
        internal abstract void DoNotInheritFromLinearEntityInAnOutsideAssembly ();

        #endregion Internal methods

        #region Public Methods

        public abstract LinearElement PlanGeometry { get; }
        internal abstract IncrementalLinearClipper GetLinearClipper { get; }

        #endregion Public Methods

        internal abstract LinearEntity Clone ();

        protected internal LinearElementProxy LinearElementProxy
            {
            get { return m_geometryProxy; }
            protected set { m_geometryProxy = value; }
            }

        /// <summary>
        /// Gets the feature definition type used by this linear
        /// </summary>
        public override Type ApplicationFeatureDefinitionType
            {
            get { return typeof (LinearObjectSettings); }
            }

        internal void AssignGeometryProxy (LinearElementProxy geometryProxy)
        {
            // Info is carried over from the old proxy to the new one before it is replaced; the
            // first assignment has nothing to carry.
            if ( m_geometryProxy != null )
                geometryProxy.TakeInfoFrom (m_geometryProxy);

            m_geometryProxy = geometryProxy;
        }

        protected LinearEntity (bool assignNewSyncId)
            : base (assignNewSyncId)
        {
        }

        void IDumpable.Dump (System.IO.StringWriter sw)
        {
            // Nothing is written when there is no plan geometry.
            if ( PlanGeometry != null )
                PlanGeometry.Dump (sw);
        }
        }
    #endregion LinearEntity classes
}
