namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    ///   Options that contain information for displaying the standard variables options
    /// </summary>
    public class StandardVariablesOptions
    {
        /// <summary>
        /// Res, t, the maximum coefficient of deceleration, the grade threshold, the rounding
        /// multiple and the road category have no initializer, so a new instance starts them at
        /// zero or the enum's zero value until a caller sets them.
        /// </summary>
        private double m_Res;
        private double m_t;     
        private double m_maxCoefficientOfDeceleration;
        private double m_gradeThreshold;
        private int m_roundingMultiple;
        private RoadCategory m_roadCategory;
        /// <summary>
        /// Ro, Cx, S and M start from these fixed values and are used as given, since no setter
        /// here checks range or sign.
        /// </summary>
        private double m_ro = 1.15;
        private double m_cx = 0.35;
        private double m_S = 2.1;
        private double m_m = 1250;
        /// <summary>
        /// The speed step starts at 0.1. A zero or negative value set here is kept as is.
        /// </summary>
        private double m_V_interval = 0.1;
        /// <summary>
        /// Gravity, the coefficient of deceleration and the reaction time start at 9.81, 0.36 and
        /// 2.5, and any caller may replace them.
        /// </summary>
        private double m_gravityConstant = 9.81;
        /// <summary>
        /// This value is kept apart from MaxCoefficientOfDeceleration. Setting one never changes
        /// the other.
        /// </summary>
        private double m_coefficientOfDeceleration = 0.36;
        private double m_reactionTime = 2.5;
        public StandardVariablesOptions()
        {
           
        }
        #region Public properties      

        /// <summary>
        /// Ro
        /// </summary>
        public double Ro
        {
            get { return m_ro; }
            set { m_ro = value; }
        }
        /// <summary>
        /// Cx
        /// </summary>
        public double Cx
        {
            get { return m_cx; }
            set { m_cx = value; }
        }
        /// <summary>
        /// S
        /// </summary>
        public double S
        {
            get { return m_S; }
            set { m_S = value; }
        }
        /// <summary>
        /// M
        /// </summary>
        public double M
        {
            get { return m_m; }
            set { m_m = value; }
        }
        /// <summary>
        /// Gets or sets the Res
        /// </summary>
        public double Res
        {
            get { return m_Res; }
            set { m_Res = value; }
        }
        /// <summary>
        /// Gets or sets the 't'
        /// </summary>
        public double t
        {
            get { return m_t; }
            set { m_t = value; }
        }
        /// <summary>
        /// v interval
        /// </summary>
        public double V_interval
        {
            get { return m_V_interval; }
            set { m_V_interval = value; }
        }
        /// <summary>
        /// Gravity Constant
        /// </summary>
        public double GravityConstant
        {
            get { return m_gravityConstant; }
            set { m_gravityConstant = value; }
        }
        /// <summary>
        /// CoefficientOfDeceleration
        /// </summary>
        public double CoefficientOfDeceleration
        {
            get { return m_coefficientOfDeceleration; }
            set { m_coefficientOfDeceleration = value; }
        }
        /// <summary>
        /// Gets or sets the maximum coefficient of deceleration
        /// </summary>
        public double MaxCoefficientOfDeceleration
        {
            get { return m_maxCoefficientOfDeceleration; }
            set { m_maxCoefficientOfDeceleration = value; }
        }
        /// <summary>
        /// Reaction Time
        /// </summary>
        public double ReactionTime
        {
            get { return m_reactionTime; }
            set { m_reactionTime = value; }
        }
        /// <summary>
        /// Gets or sets the Grade Threshold
        /// </summary>
        public double GradeThreshold
        {
            get { return m_gradeThreshold; }
            set { m_gradeThreshold = value; }
        }
        /// <summary>
        /// Gets or sets the Rounding Multiple
        /// </summary>
        public int RoundingMultiple
        {
            // Stored as an integer with no check, so zero or a negative multiple is accepted here.
            get { return m_roundingMultiple; }
            set { m_roundingMultiple = value; }
        }
        /// <summary>
        /// Gets or sets the road category
        /// </summary>
        public RoadCategory RoadCategory
        {
            get { return m_roadCategory; }
            set { m_roadCategory = value; }
        }

        #endregion
    }
}
