using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>
	/// Structure to hold the stroking parameters for the requested geometry.
    /// </summary>
    public class StrokingParameters
    {
        /// <summary>
        /// Both filter tolerances default to 0, and the units are the ones used for stroking.
        /// </summary>
        private double m_verticalFilterTolerance = 0.0;
        private double m_horizontalFilterTolerance = 0.0;
        /// <summary>
        /// The linear, curve and profile stroking values and the station lock default to the
        /// Helpers constants.
        /// </summary>
        private double m_linearStroking = Helpers.DefaultLinearStroking;
        private double m_curveStroking = Helpers.DefaultCurveStroking;
        private double m_profileCurveStroking = Helpers.DefaultProfileStroking;
        private bool m_stationLock = Helpers.DefaultStationLock;
        /// <summary>
        /// Stroking is by chord unless it is changed; the by-step method only matters when
        /// StrokingMethod.ByStep is chosen.
        /// </summary>
        private StrokingMethod m_strokeMethod = StrokingMethod.ByChords;
        /// <summary>
        /// Left at the enum default until it is set.
        /// </summary>
        private StrokingByStepMethod m_strokeByStepMethod;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public StrokingParameters()
        {}

        /// <summary>
        /// This parameter specifies how the geometry is to be stroked, i.e., either by chord length or by step length. 
        /// Only straight lines and simple spirals are stroked by chord length. Circular arcs and complex spirals are stroked by step length.
        /// </summary>
        public virtual StrokingMethod StrokingMethodOption
        {
            get { return m_strokeMethod; }
            set { m_strokeMethod = value; }
        }

        /// <summary>
        /// If StrokingMethod is StrokingMethod::ByStep, this parameter specifies the method that should be used by default.
        /// StrokingByStepMethod can be AccurateAtTransitionEnds or AccurateAtMidordinates.  (Only works for Stroke at this time)
        /// </summary>
        public virtual StrokingByStepMethod StrokingByStepMethodOption
        {
            get { return m_strokeByStepMethod; }
            set { m_strokeByStepMethod = value; }
        }

        /// <summary>
        /// SHP/LES/CR/ST/PRO, OFN field 28
        /// </summary>
        public virtual double ProfileStroking
        {
            // No range check: any double is stored, including zero or a negative value.
            set { m_profileCurveStroking = value; }
            get { return m_profileCurveStroking; }
        }

        /// <summary>
        /// SHP/LES/CR/ST/LIN/ALL, OFN field 24
        /// </summary>
        public virtual double LinearStroking
        {
            set { m_linearStroking = value;}
            get { return m_linearStroking; }
        }

        /// <summary>
        /// Defaults to Helpers.DefaultStationLock.
        /// </summary>
        public virtual bool StationLock
        {
            get { return m_stationLock; }
            set { m_stationLock = value; }
        }

        /// <summary>
        /// Set or retrieve the vertical filter tolerance. 
        /// 
        /// The value of this filter is dependent upon the STDUNI in which the Cif is being stroked. 
        /// Also note that stroking a cif in a metric STDUNI but setting VerticalFilterTolerance as if 
        /// the uni were US_CHAIN AND VICE-VERSA will probably lead to inaccurate filtering.
        /// 
        /// It is suggested that VerticalFilterTolerance be input in the same units that you would use in text (*.geo) format.
        /// </summary>
        public virtual double VerticalFilterTolerance
        {
            get{ return m_verticalFilterTolerance; }
            set{ m_verticalFilterTolerance = value; }
        }

        /// <summary>
        /// Set or retrieve the horizontal filter tolerance. 
        /// 
        /// The value of this filter is dependent upon the STDUNI in which the Cif is being stroked. 
        /// Also note that stroking a cif in a metric STDUNI but setting HorizontalFilterTolerance as 
        /// if the uni were US_CHAIN AND VICE-VERSA will probably lead to inaccurate filtering.
        /// 
        /// It is suggested that HorizonalFilterTolerance be input in the same units that you would use in text (*.geo) format.
        /// </summary>
        public virtual double HorizontalFilterTolerance
        {
            get{ return m_horizontalFilterTolerance; }
            set { m_horizontalFilterTolerance = value; }
        }

        /// <summary>
        /// Set or retrieve the Curve stroking
        /// //SHP/LES/CR/ST/CIR/CHD for circular curves
        /// //SHP/LES/CR/ST/CIR/STP for spirals
        /// </summary>
        public virtual double CurveStroking
        {
            set { m_curveStroking = value; }
            get { return m_curveStroking; }
        }
    }
}
