/*
 * Holds one mutable direction value as a model Parameter; the public constructor sets the value,
 * and the empty protected one is exposed to this assembly through the internal Create factory.
 */
namespace Bentley.RalmeNo.GeometryModel
    {
    public class DirectionParameter : Bentley.RalmeNo.Model.Parameter
        {
        private double m_direction;

        protected DirectionParameter()
            {
            }
        internal static DirectionParameter Create ()
            {
            return new DirectionParameter ();
            }

        public DirectionParameter(double direction)
            {
            m_direction = direction;
            }

        public double Direction
            {
            get { return m_direction; }
            set { m_direction = value; }
            }
        } // DirectionParameter
    }
