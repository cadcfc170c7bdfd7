/*
 * Holds a position index that starts at -1 and an ellipsoid name; each read of Current builds a
 * new Ellipsoid from that name.
 */
namespace Bentley.GeoCoordinatesNET
{
    public class EllipsoidEnumerator
    {
        private int m_currentIndex;
        private string m_currentEllipsoidName;

        public EllipsoidEnumerator()
        {
            m_currentIndex = -1;
        }

        public Ellipsoid Current
        {
            get
                {
                return new Ellipsoid (m_currentEllipsoidName);
                }
        }
    }
}
