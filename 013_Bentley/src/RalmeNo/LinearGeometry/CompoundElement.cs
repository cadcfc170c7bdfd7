using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// A linear element that overrides Z.Plan's Profiled Linear Element ProfiledStroking method.
    /// </summary>
    public unsafe sealed partial class CompoundElement : ProfiledElement, IReversible
        {
        /// <summary>
        /// Returns unmanaged object pointer
        /// </summary>
        /// <returns></returns>
        private IBcCompoundElement* GetUnmanaged ()
            {
            return (IBcCompoundElement*) getBcLinearEl();
            }
        /// <summary>
        /// Gets the start distance
        /// </summary>
        /// <returns></returns>
        public double GetProfileDefinedStartDistance()
            {
            // The profile X is read as a chord distance and converted to a distance along the
            // element.
            DPoint3d pt = ProfileDefinition.StartPoint.Coordinates;
            return GetDistanceAlongFromChordDistance(pt.X);
            }
        /// <summary>
        /// Gets the end distance
        /// </summary>
        /// <returns></returns>
        public double GetProfileDefinedEndDistance()
            {
            DPoint3d pt = ProfileDefinition.EndPoint.Coordinates;
            return GetDistanceAlongFromChordDistance(pt.X);
            }
        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override sealed void Accept(LinearElementVisitor visitor)
            {
                visitor.Visit(this);
            }
        }
    }
