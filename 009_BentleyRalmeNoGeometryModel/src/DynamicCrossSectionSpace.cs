using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Settings;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel.CadSystem;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Virtual representation of a Dynamic Cross Section.  There will normally only be one of these per <see cref="GeometricSpace"/>.  DynamicCrossSectionSpaces are
    /// constructed by user action from a <see cref="LinearEntity"/> and <see cref="VerticalEntity"/> and used for display and manipulation of <see cref="GeometricEntity"/> objects.
    /// </summary>
    public class DynamicCrossSectionSpace : GeometricSpace
    {
        /// <summary>
        /// Called by GeometricSpace.CreateGeometricSpaceFor to persist a transient instance.
        /// </summary>
        protected DynamicCrossSectionSpace()
        {
        }

        /// <summary>
        /// Conversion from static to dynamic method normalizes namespace and allows correct function of standard objects 
        /// create mechanism.
        /// </summary>
        /// <returns></returns>
        internal static DynamicCrossSectionSpace Create()
        {
            return new DynamicCrossSectionSpace();
        }

        internal IObjectHolder GeometricModelHolder
        {
            get
            {
                // The holder is created at field initialisation, so it is not null unless null is
                // assigned through this setter.
                return m_geometricModel;
            }
            set
            {
                m_geometricModel = value;
            }
        }
        /// <summary>
        /// Returns the GeometricModel in which the creation of the <see cref="GeometricEntity"/> elements within the <see cref="GeometricSpace"/> was defined.
        /// </summary>
        public override GeometricModel GeometricModel
        {
            get
            {
                // Throws if a null holder was assigned through GeometricModelHolder. Otherwise it
                // returns null when nothing is referenced.
                return m_geometricModel.ObjectReference as GeometricModel;
            }
        }

        /// <summary>
        /// Returns the GeometricSpaceType for this GeometricSpace.  This method always returns 
        /// <see cref="GeometricSpaceType.DynamicCrossSectionSpace"/>.
        /// </summary>
        public override GeometricSpaceType GeometricSpaceType
        { 
            get
            {
                return GeometricSpaceType.DynamicCrossSectionSpace;
            }
        }
        /// <summary>
        /// Returns the definition or source of the space.  A DynamicCrossSectionSpace is necessarily defined by 
        /// a <see cref="LinearEntity"/>.
        /// </summary>
        public LinearEntity LinearDefinition
        {
            get
            {
                return m_linearEntity;
            }
            // Assignable only within the assembly, so the definition and the distance are set by
            // the code that builds the space.
            internal set
            {
                m_linearEntity = value;
            }
        }
        /// <summary>
        /// Returns the distance along definition of the dynamic cross section space.
        /// </summary>
        public double DistanceAlong
        {
            get
            {
                return m_distanceAlong;
            }
            internal set
            {
                m_distanceAlong = value;
            }
        }
        /// <summary>
        /// Does nothing; DistanceAlong and LinearDefinition keep whatever values were assigned.
        /// </summary>
        internal void Initialize()
        {
            return;
        }
        private LinearEntity m_linearEntity;
        private double m_distanceAlong;
        private IObjectHolder m_geometricModel = new ObjectHolder();
    }
}
