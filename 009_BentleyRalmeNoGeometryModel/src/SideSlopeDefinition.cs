/*
 * Holds the settings of one side slope as entry objects. These cover direction, slope option,
 * cut/fill choice, corner handling, the transition between start and end, the range along the
 * element, cut and fill slopes at each end, up/down choices, and a target elevation, distance or
 * surface. The class only stores and returns references, with no validation or computation. The
 * three populated constructors differ in how slopes are given: separate cut and fill slopes
 * without up/down options, one slope per end shared by cut and fill, or separate slopes with
 * up/down options.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public class SideSlopeDefinition
    {
        /// <summary>
        /// Members start at 1, so the enum's default value of 0 names no member.
        /// </summary>
        public enum SlopeTransitionMethod
        {
            Constant = 1,
            Parabolic = 2,
            ReverseSymmetrical = 3,
            Spline = 4
        }

        /// <summary>
        /// Also starts at 1; an unset OptionEntry field here is null rather than holding a default
        /// member.
        /// </summary>
        public enum SideSlopeUpDownOption
        {
            Up = 1,

            Down = 2
        }

        /// <summary>
        /// Every field except the two distance methods starts null, so after the parameterless
        /// constructor most properties return null until assigned.
        /// </summary>
        OptionEntry<DTMSideSlopeDirection> m_slopeDirection = null;
        OptionEntry<DTMSideSlopeCornerOption> m_sideSlopeCornerOption = null;
        OptionEntry<SlopeTransitionMethod> m_transitionMethod = null;
        OptionEntry<DTMSideSlopeOption> m_sideSlopeOption = null;
        OptionEntry<DTMSideSlopeCutFillOption> m_cutFillOption = null;
        OptionEntry<DTMSideSlopeStrokeCornerOption> m_sideSlopeStrokeCornerOption = null;
        /// <summary>
        /// Both distance methods default to EntireElement, but each populated constructor
        /// overwrites them with whatever is passed, null included.
        /// </summary>
        OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
        OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
        OptionEntry<SideSlopeUpDownOption> m_startUpDownOption = null;
        OptionEntry<SideSlopeUpDownOption> m_endUpDownOption = null;
        /// <summary>
        /// Four slopes cover cut and fill at each end; the shared-slope constructor stores the same
        /// object in both the cut and fill field of an end.
        /// </summary>
        SlopeEntry m_startCutSlope = null;
        SlopeEntry m_endCutSlope = null;
        SlopeEntry m_startFillSlope = null;
        SlopeEntry m_endFillSlope = null;
        /// <summary>
        /// Kept alongside m_toElevationOrDistance as a possible target; both are stored whatever
        /// the other options hold.
        /// </summary>
        DTMEntity m_refDTM = null;
        SignedDistanceEntry m_toElevationOrDistance = null;
        DistanceAlongEntry m_startDistance = null;
        DistanceAlongEntry m_endDistance = null;
        BoolEntry m_fullRange = null;

        /// <summary>
        /// Leaves every setting at its field default for later assignment through the properties.
        /// </summary>
        public SideSlopeDefinition()
        {
        }
                             
        /// <summary>
        /// Takes separate cut and fill slopes for each end and sets both up/down options to null.
        /// Nothing is checked, so null arguments are stored as they are.
        /// </summary>
        public SideSlopeDefinition(OptionEntry<DTMSideSlopeDirection> sideSlopeDirection,
                                   OptionEntry<DTMSideSlopeOption> sideSlopeOption, 
                                   OptionEntry<SlopeTransitionMethod> transitionMethod,
                                   OptionEntry<DTMSideSlopeCutFillOption> sideSlopeCutFillOption,
                                   OptionEntry<DTMSideSlopeCornerOption> sideSlopeCornerOption,
                                   OptionEntry<DTMSideSlopeStrokeCornerOption> sideSlopeStrokeCornerOption,
                                   OptionEntry<DistanceDefinitionMethod> startDistanceMethod,
                                   OptionEntry<DistanceDefinitionMethod> endDistanceMethod,
                                   BoolEntry isFullRange,
                                   DistanceAlongEntry startDistance,
                                   DistanceAlongEntry endDistance,
                                   SlopeEntry startCutSlope,
                                   SlopeEntry endCutSlope,
                                   SlopeEntry startFillSlope,
                                   SlopeEntry endFillSlope,
                                   SignedDistanceEntry toElevationOrDistance,
                                   DTMEntity toDTM)
        {
            m_slopeDirection = sideSlopeDirection;
            m_sideSlopeOption = sideSlopeOption;
            m_sideSlopeCornerOption = sideSlopeCornerOption;
            m_transitionMethod = transitionMethod;
            m_cutFillOption = sideSlopeCutFillOption;
            m_sideSlopeStrokeCornerOption = sideSlopeStrokeCornerOption;
            m_startDistanceMethod = startDistanceMethod;
            m_endDistanceMethod = endDistanceMethod;
            m_startDistance = startDistance;
            m_endDistance = endDistance;
            m_refDTM = toDTM;
            m_toElevationOrDistance = toElevationOrDistance;
            m_startCutSlope = startCutSlope;
            m_startFillSlope = startFillSlope;
            m_endCutSlope = endCutSlope;
            m_endFillSlope = endFillSlope;
            m_fullRange = isFullRange;
            // These explicit nulls repeat the field defaults.
            m_startUpDownOption = null;
            m_endUpDownOption = null;
        }

        /// <summary>
        /// Has the same parameter count as the first overload, and the overloads are told apart by
        /// the two parameters after the end slope: up/down options here, fill slopes there. Each
        /// end's single slope is stored as both the cut and the fill slope. Cut and fill then share
        /// one object until a setter replaces one of them.
        /// </summary>
        public SideSlopeDefinition(OptionEntry<DTMSideSlopeDirection> sideSlopeDirection,
                                   OptionEntry<DTMSideSlopeOption> sideSlopeOption,
                                   OptionEntry<SlopeTransitionMethod> transitionMethod,
                                   OptionEntry<DTMSideSlopeCutFillOption> sideSlopeCutFillOption,
                                   OptionEntry<DTMSideSlopeCornerOption> sideSlopeCornerOption,
                                   OptionEntry<DTMSideSlopeStrokeCornerOption> sideSlopeStrokeCornerOption,
                                   OptionEntry<DistanceDefinitionMethod> startDistanceMethod,
                                   OptionEntry<DistanceDefinitionMethod> endDistanceMethod,
                                   BoolEntry isFullRange,
                                   DistanceAlongEntry startDistance,
                                   DistanceAlongEntry endDistance,
                                   SlopeEntry startSlope,
                                   SlopeEntry endSlope,
                                   OptionEntry<SideSlopeUpDownOption> startUpDownOption,
                                   OptionEntry<SideSlopeUpDownOption> endUpDownOption,
                                   SignedDistanceEntry toElevationOrDistance,
                                   DTMEntity toDTM)
        {
            m_slopeDirection = sideSlopeDirection;
            m_sideSlopeOption = sideSlopeOption;
            m_sideSlopeCornerOption = sideSlopeCornerOption;
            m_transitionMethod = transitionMethod;
            m_cutFillOption = sideSlopeCutFillOption;
            m_sideSlopeStrokeCornerOption = sideSlopeStrokeCornerOption;
            m_startDistanceMethod = startDistanceMethod;
            m_endDistanceMethod = endDistanceMethod;
            m_startDistance = startDistance;
            m_endDistance = endDistance;
            m_refDTM = toDTM;
            m_toElevationOrDistance = toElevationOrDistance;
            m_startCutSlope = startSlope;
            m_startFillSlope = startSlope;
            m_endCutSlope = endSlope;
            m_endFillSlope = endSlope;
            m_fullRange = isFullRange;
            m_startUpDownOption = startUpDownOption;
            m_endUpDownOption = endUpDownOption;
        }

        /// <summary>
        /// Like the first constructor but with up/down options appended after the surface argument,
        /// giving nineteen parameters.
        /// </summary>
        public SideSlopeDefinition(OptionEntry<DTMSideSlopeDirection> sideSlopeDirection,
                                   OptionEntry<DTMSideSlopeOption> sideSlopeOption,
                                   OptionEntry<SlopeTransitionMethod> transitionMethod,
                                   OptionEntry<DTMSideSlopeCutFillOption> sideSlopeCutFillOption,
                                   OptionEntry<DTMSideSlopeCornerOption> sideSlopeCornerOption,
                                   OptionEntry<DTMSideSlopeStrokeCornerOption> sideSlopeStrokeCornerOption,
                                   OptionEntry<DistanceDefinitionMethod> startDistanceMethod,
                                   OptionEntry<DistanceDefinitionMethod> endDistanceMethod,
                                   BoolEntry isFullRange,
                                   DistanceAlongEntry startDistance,
                                   DistanceAlongEntry endDistance,
                                   SlopeEntry startCutslope,
                                   SlopeEntry endCutSlope,
                                   SlopeEntry startFillSlope,
                                   SlopeEntry endFillSlope,
                                   SignedDistanceEntry toElevationOrDistance,
                                   DTMEntity toDTM,
                                   OptionEntry<SideSlopeUpDownOption> startUpDownOption,
                                   OptionEntry<SideSlopeUpDownOption> endUpDownOption)
        {
            m_slopeDirection = sideSlopeDirection;
            m_sideSlopeOption = sideSlopeOption;
            m_sideSlopeCornerOption = sideSlopeCornerOption;
            m_transitionMethod = transitionMethod;
            m_cutFillOption = sideSlopeCutFillOption;
            m_sideSlopeStrokeCornerOption = sideSlopeStrokeCornerOption;
            m_startDistanceMethod = startDistanceMethod;
            m_endDistanceMethod = endDistanceMethod;
            m_startDistance = startDistance;
            m_endDistance = endDistance;
            m_refDTM = toDTM;
            m_toElevationOrDistance = toElevationOrDistance;
            m_startCutSlope = startCutslope;
            m_startFillSlope = startFillSlope;
            m_endCutSlope = endCutSlope;
            m_endFillSlope = endFillSlope;
            m_fullRange = isFullRange;
            m_startUpDownOption = startUpDownOption;
            m_endUpDownOption = endUpDownOption;
        }

        /// <summary>
        /// Each setter replaces the stored entry reference and each getter returns it as stored,
        /// possibly null.
        /// </summary>
        public OptionEntry<DTMSideSlopeDirection> SideSlopeDirection
        {
            set { m_slopeDirection = value; }
            get { return m_slopeDirection; }
        }

        /// <summary>
        /// Shares m_transitionMethod with SideSlopeTransitionMethod, so assigning either property
        /// changes what both return.
        /// </summary>
        public OptionEntry<SlopeTransitionMethod> TransitionMethod
        {
            get { return m_transitionMethod; }
            set { m_transitionMethod = value; }
        }

        /// <summary>
        /// Nothing ties this method to StartDistance; the two are set and read independently.
        /// </summary>
        public OptionEntry<DistanceDefinitionMethod> StartDistanceMethod
        {
            get { return m_startDistanceMethod; }
            set { m_startDistanceMethod = value; }
        }

        public OptionEntry<DistanceDefinitionMethod> EndDistanceMethod
        {
            get { return m_endDistanceMethod; }
            set { m_endDistanceMethod = value; }
        }

        public OptionEntry<DTMSideSlopeCornerOption> SideSlopeCornerOption
        {
            get { return m_sideSlopeCornerOption; }
            set { m_sideSlopeCornerOption = value; }
        }

        public OptionEntry<DTMSideSlopeStrokeCornerOption> SideSlopeStrokeCornerOption
        {
            get { return m_sideSlopeStrokeCornerOption; }
            set { m_sideSlopeStrokeCornerOption = value; }
        }

        
        /// <summary>
        /// A second accessor for the same field as TransitionMethod.
        /// </summary>
        public OptionEntry<SlopeTransitionMethod> SideSlopeTransitionMethod
        {
            set { m_transitionMethod = value; }
            get { return m_transitionMethod; }
        }

        /// <summary>
        /// Stored independently of the cut/fill option and the target fields; no combination is
        /// rejected.
        /// </summary>
        public OptionEntry<DTMSideSlopeOption> SideSlopeOption
        {
            set { m_sideSlopeOption = value; }
            get { return m_sideSlopeOption; }
        }

        public OptionEntry<DTMSideSlopeCutFillOption> CutFillOption
        {
            set { m_cutFillOption = value; }
            get { return m_cutFillOption; }
        }

        /// <summary>
        /// Assigning a start cut slope after shared-slope construction separates it from the start
        /// fill slope, which keeps the old object.
        /// </summary>
        public SlopeEntry StartCutSlope
        {
            set { m_startCutSlope = value; }
            get { return m_startCutSlope; }
        }

        public SlopeEntry EndCutSlope
        {
            set { m_endCutSlope = value; }
            get { return m_endCutSlope; }
        }

        /// <summary>
        /// Assigning a start fill slope likewise replaces only the fill reference and leaves the
        /// cut slope untouched.
        /// </summary>
        public SlopeEntry StartFillSlope
        {
            set { m_startFillSlope = value; }
            get { return m_startFillSlope; }
        }

        public SlopeEntry EndFillSlope
        {
            set { m_endFillSlope = value; }
            get { return m_endFillSlope; }
        }

        /// <summary>
        /// May stay null; nothing here requires a surface target.
        /// </summary>
        public DTMEntity ToDTMEntity
        {
            set { m_refDTM = value; }
            get { return m_refDTM; }
        }

        /// <summary>
        /// A signed entry, so the stored value may be negative.
        /// </summary>
        public SignedDistanceEntry ElevationOrDistance
        {
            set { m_toElevationOrDistance = value; }
            get { return m_toElevationOrDistance; }
        }

        /// <summary>
        /// Start and end distances are kept independent of each other and of the distance methods;
        /// no ordering between them is enforced here.
        /// </summary>
        public DistanceAlongEntry StartDistance
        {
            set { m_startDistance = value; }
            get { return m_startDistance; }
        }

        public DistanceAlongEntry EndDistance
        {
            set { m_endDistance = value; }
            get { return m_endDistance; }
        }

        /// <summary>
        /// Stored beside the start and end distances; setting it neither clears nor checks them.
        /// </summary>
        public BoolEntry IsFullRange
        {
            set { m_fullRange = value; }
            get { return m_fullRange; }
        }

        /// <summary>
        /// Null after the first populated constructor or the parameterless one unless assigned
        /// here.
        /// </summary>
        public OptionEntry<SideSlopeUpDownOption> StartUpDownOption
        {
            set { m_startUpDownOption = value; }
            get { return m_startUpDownOption; }
        }

        public OptionEntry<SideSlopeUpDownOption> EndUpDownOption
        {
            set { m_endUpDownOption = value; } 
            get { return m_endUpDownOption; }
        }
    }
}
