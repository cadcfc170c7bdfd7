/*
 * Stores one mutable angle value as a model Parameter, built either from a given angle or empty
 * through the internal Create factory.
 */
namespace Bentley.RalmeNo.GeometryModel
    {
    public class AngleParameter : Bentley.RalmeNo.Model.Parameter
        {
        private double m_angle;
        protected AngleParameter() { }
        internal static AngleParameter Create() { return new AngleParameter(); }
        public AngleParameter(double angle)
            { m_angle = angle; }
        public double Angle
            {
            get { return m_angle; }
            set { m_angle = value; }
            }
        } ;
    }
