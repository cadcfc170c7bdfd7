using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// Class which provides access to protected members of ProfiledElement
    /// </summary>
    internal unsafe partial class ProfiledElementInternal : ProfiledElement
        {
        /// <summary>
        /// Creates a ProfiledElementInternal from IBcProfiledLinearEl
        /// </summary>
        /// <param name="bcProfiledLinearEl"></param>
        public ProfiledElementInternal (IBcProfiledLinearEl* bcProfiledLinearEl)
            : base (bcProfiledLinearEl)
            {
            }

        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override void Accept (LinearElementVisitor visitor)
            {
            }
        }
    }
