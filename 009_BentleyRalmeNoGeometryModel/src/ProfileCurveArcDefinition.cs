using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{

    /// <summary>
    /// Defines an end of the profile curve based upon DeltaX, slope, profile elements, or points.
    /// </summary>
    public class ProfileCurveArcDefinition
    {

        #region Private Attributes

        /// <summary>
        /// Both ends default to DeltaX, so the parameterless constructor and the element-based
        /// constructors start from a defined method.
        /// </summary>
        private ProfileCurveArcDefinitionMethod m_startMethod = ProfileCurveArcDefinitionMethod.DeltaX;
        private ProfileCurveArcDefinitionMethod m_endMethod = ProfileCurveArcDefinitionMethod.DeltaX;
        private Entry m_startEntry;
        private Entry m_endEntry;
        private ProfileEntity m_startElement;
        private ProfileEntity m_endElement;

        #endregion

        #region Constructors

        /// <summary>
        /// COnstructor to define the start and end of the profile curve by DeltaX.
        /// </summary>
        /// <param name="startDeltaX">DeltaX at start of profile curve.</param>
        /// <param name="endDeltaX">DeltaX at end of profile curve.</param>
        public ProfileCurveArcDefinition(SignedDistanceEntry startDeltaX, SignedDistanceEntry endDeltaX)
        {
            // DeltaX constructor; both entries are stored as signed distances and read back
            // through StartDeltaX and EndDeltaX.
            m_startMethod = m_endMethod = ProfileCurveArcDefinitionMethod.DeltaX;
            m_startEntry = startDeltaX;
            m_endEntry = endDeltaX;
        }

        /// <summary>
        /// Constructor to define the start and end of the profile curve by two points. X,Y at the start/end of the profile element on which the profile curve lies.
        /// </summary>
        /// <param name="startPoint">The profile curve Start Point.</param>
        /// <param name="endPoint">The profile curve End Point.</param>
        public ProfileCurveArcDefinition(PointEntry startPoint, PointEntry endPoint)
        {
            m_startMethod = ProfileCurveArcDefinitionMethod.Point;
            m_startEntry = startPoint;
            m_endMethod = ProfileCurveArcDefinitionMethod.Point;
            m_endEntry = endPoint;
        }
        /// <summary>
        /// General constructor to define the start and end of the profile curve any of the defintion options.
        /// </summary>
        /// <param name="startMethod">Method to define the start of the profile curve.</param>
        /// <param name="startElement">Element defined for pulling the start of the profile curve, if the start method is defined to be from an element..</param>
        /// <param name="endMethod">Method to define the end of the profile curve.</param>
        /// <param name="endElement">Element defined for pulling the end of the profile curve, if the start method is defined to be from an element.</param>
        public ProfileCurveArcDefinition(ProfileCurveArcDefinitionMethod startMethod,
                                                                                 ProfileEntity startElement,
                                                                                 ProfileCurveArcDefinitionMethod endMethod,
                                                                                 ProfileEntity endElement)
        {
            // This constructor sets no entries, so the start and end entry getters return null
            // until a setter is called.
            m_startMethod = startMethod;
            m_startElement = startElement;
            m_endMethod = endMethod;
            m_endElement = endElement;
        }

        /// <summary>
        /// Constructor to define the start of the profile curve to be on an element with one defined by a point.
        /// </summary>
        /// <param name="startMethod">Method to define the start of the profile curve.</param>
        /// <param name="startElement">Element defined for pulling the start of the profile curve, if the start method is defined to be from an element.</param>
        /// <param name="endPoint">The profile curve End Point.</param>
        public ProfileCurveArcDefinition(ProfileCurveArcDefinitionMethod startMethod,
                                         ProfileEntity startElement,
                                         PointEntry endPoint)
        {
            // The start entry stays null; only the start element defines the start.
            m_startMethod = startMethod;
            m_startElement = startElement;
            m_endMethod = ProfileCurveArcDefinitionMethod.Point;
            m_endEntry = endPoint;
        }

        /// <summary>
        ///  Constructor to define the end of the profile curve to be on an element with one defined by a point.
        /// </summary>
        /// <param name="startPoint">The profile curve Start Point.</param>
        /// <param name="endMethod">Method to define the end of the profile curve.</param>
        /// <param name="endElement">Element defined for pulling the start of the profile curve, if the start method is defined to be from an element.</param>
        public ProfileCurveArcDefinition(PointEntry startPoint,
                                                                             ProfileCurveArcDefinitionMethod endMethod,
                                                                             ProfileEntity endElement)
        {
            // The end entry stays null; only the end element defines the end.
            m_endMethod = endMethod;
            m_endElement = endElement;
            m_startMethod = ProfileCurveArcDefinitionMethod.Point;
            m_startEntry = startPoint;
        }

        /// <summary>
        /// Default constructor. Defines start and end by deltaX.
        /// </summary>
        public ProfileCurveArcDefinition()
        {

        }
    #endregion
        #region Public Methods
        /// <summary>
        /// Method to define the start of the profile curve by DeltaX.
        /// </summary>
        /// <param name="deltax">DeltaX from the back to the ProfileCurve.</param>
        public void SetStartByDeltaX(SignedDistanceEntry deltax)
        {
            m_startMethod = ProfileCurveArcDefinitionMethod.DeltaX;
            m_startEntry = deltax;
        }

        /// <summary>
        /// Method to define the start of the profile curve by Point.
        /// </summary>
        /// <param name="point">Point of the start of the profile curve.</param>
        public void SetStartByPoint(PointEntry point)
        {
            m_startEntry = point;
            m_startMethod = ProfileCurveArcDefinitionMethod.Point;
        }

        /// <summary>
        /// Method to define the end of the profile curve by DeltaX.
        /// </summary>
        /// <param name="deltax">DeltaX defintion for the end of the profile curve.</param>
        public void SetEndByDeltaX(SignedDistanceEntry deltax)
        {
            // Setting the end entry replaces any earlier end value whatever its type.
            m_endEntry = deltax;
            m_endMethod = ProfileCurveArcDefinitionMethod.DeltaX;
        }

        /// <summary>
        /// Method to define the end of the profile curve by Point.
        /// </summary>
        /// <param name="point">Point for the end of the profile curve.</param>
        public void SetEndByPoint(PointEntry point)
        {
            m_endEntry = point;
            m_endMethod = ProfileCurveArcDefinitionMethod.Point;
        }

        /// <summary>
        /// Method to define the end of the profile by length.
        /// </summary>
        /// <param name="length">Length of the profile curve.</param>
        public void SetEndByLength(SignedDistanceEntry length)
        {
            // Length shares the end entry slot with DeltaX, so EndDeltaX and Length return the
            // same object; EndMethod tells them apart.
            m_endEntry = length;
            m_endMethod = ProfileCurveArcDefinitionMethod.Length;
        }

        /// <summary>
        /// Method to define the start of the profile curve to lie on another element.
        /// </summary>
        /// <param name="element">Element on which the start of the profile curve is to lie.</param>
        public void SetStartByElementTangency(ProfileEntity element)
        {
            // The start entry is left as it was; only the method and element change.
            m_startMethod = ProfileCurveArcDefinitionMethod.TangencyPoint;
            m_startElement = element;
        }

        /// <summary>
        /// Method to define the end of the profile curve to lie on another element.
        /// </summary>
        /// <param name="element">Element on which the end of the profile element lies</param>
        public void SetEndByElementTangency(ProfileEntity element)
        {
            // The end entry is left as it was; only the method and element change.
            m_endMethod = ProfileCurveArcDefinitionMethod.TangencyPoint;
            m_endElement = element;
        } 
        #endregion

        #region Methods getters
        /// <summary>
        /// Gets the method by which to define the start of the profile curve.
        /// </summary>
        public ProfileCurveArcDefinitionMethod StartMethod => m_startMethod;

         internal Entry StartEntry => m_startEntry;

        /// <summary>
        /// Returns null unless the start entry is a SlopeEntry; no setter here stores a slope.
        /// </summary>
        internal SlopeEntry StartSlope => m_startEntry as SlopeEntry;

        internal SignedDistanceEntry StartDeltaX => m_startEntry as SignedDistanceEntry;

        internal PointEntry StartPoint => m_startEntry as PointEntry;
        /// <summary>
        /// Gets the element by which the profile curve start is to be defined.
        /// </summary>
        internal ProfileEntity StartElement => m_startElement;

        /// <summary>
        /// Gets the element by which the end of the profile curve is defined.
        /// </summary>
        internal ProfileEntity EndElement => m_endElement;

        /// <summary>
        /// Gets the method by which the end of the profile curve is defined.
        /// </summary>
        public ProfileCurveArcDefinitionMethod EndMethod => m_endMethod;

        internal Entry EndEntry => m_endEntry;
        
        internal SignedDistanceEntry EndDeltaX => m_endEntry as SignedDistanceEntry;

        /// <summary>
        /// Returns null unless the end entry is a SlopeEntry; no setter here stores a slope.
        /// </summary>
        internal SlopeEntry EndSlope => m_endEntry as SlopeEntry;

        internal PointEntry EndPoint => m_endEntry as PointEntry;
        /// <summary>
        /// Returns the same object as EndDeltaX whenever the end entry is a signed distance,
        /// whichever method set it.
        /// </summary>
        internal SignedDistanceEntry Length => m_endEntry as SignedDistanceEntry;

        #endregion

    }

}
