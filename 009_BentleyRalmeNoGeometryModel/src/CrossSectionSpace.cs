/*
 * Cross-section flavour of SectionSpace: both constructors only forward to the base, and the two
 * overrides fix its space type to CrossSectionSpace and turn off the DTM profile flag.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.ContentManagementModel.GraphicalComponent;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Settings;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class CrossSectionSpace : SectionSpace
        {
        internal CrossSectionSpace () : base ()
            {
            }

        public CrossSectionSpace (LinearEntity2dInPlan linearDefinition) : base (linearDefinition)
            {
            }
        
        public override GeometricSpaceType GeometricSpaceType
            {
            get
                {
                return GeometricSpaceType.CrossSectionSpace;
                }
            }

        /// <summary>
        /// Always false, so any SectionSpace behaviour gated on this flag is skipped for
        /// cross-section spaces.
        /// </summary>
        protected override bool WantsDTMProfile
            {
            get
                {
                return false;

                }
            }
        }
    }
