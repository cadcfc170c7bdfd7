/*
 * An immutable named 2D point: the constructor stores a name and X and Y coordinates, which are
 * then exposed only through read-only properties.
 */
namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class SuperPoint
    {
        public SuperPoint( string name, double x, double y )
        {
            m_name = name;
            m_x = x;
            m_y = y;
        }

        public string Name   { get { return m_name; }}
        public double X      { get { return m_x; }}
        public double Y      { get { return m_y; }}

        private double   m_x = 0;
        private double   m_y = 0;
        private string   m_name = "";
    }
}
