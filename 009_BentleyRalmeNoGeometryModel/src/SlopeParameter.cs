/*
 * Holds one mutable slope value as a model Parameter, built from a given slope or empty through
 * the internal Create factory.
 */
namespace Bentley.RalmeNo.GeometryModel
    {
    public class SlopeParameter : Bentley.RalmeNo.Model.Parameter
        {
        private double m_slope;

        public SlopeParameter(double slope)
            { m_slope = slope; }
        protected SlopeParameter() { }
        internal static SlopeParameter Create() { return new SlopeParameter(); }
        public double Slope
            {
            get { return m_slope; }
            set { m_slope = value; }
            }
        } // SlopeParameter
    }
