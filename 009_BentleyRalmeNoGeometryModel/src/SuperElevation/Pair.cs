/*
 * Holds two values of unrelated types side by side, each readable and writable through its own
 * property; as a struct, a Pair is copied field by field on assignment, so changing one copy
 * leaves the other untouched.
 */
namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public struct Pair<FirstType, SecondType>
    {
        private FirstType m_first;
        private SecondType m_second;

        public FirstType First 
        {
            get
            {
                return m_first;
            }
            set
            {
                m_first = value;
            }
        }

        public SecondType Second
        {
            get
            {
                return m_second;
            }
            set
            {
                m_second = value;
            }
        }

        public Pair(FirstType firstValue, SecondType secondValue)
        {
            m_first = firstValue;
            m_second = secondValue;
        }
    }
}
