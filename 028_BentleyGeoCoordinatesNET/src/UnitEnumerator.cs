/*
 * Walks units by index: MoveNext advances and checks the leading 16-bit value for that index, and
 * Current wraps the position in a new Unit.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.GeoCoordinatesNET
{
    public class UnitEnumerator
    {
        private int m_currentIndex;

        public UnitEnumerator()
        {
            m_currentIndex = -1;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe Boolean MoveNext()
        {
            Int16 unitType;
            if (m_currentIndex < -1)
                return false;
            ++m_currentIndex;
            unitType = *(Int16*)Module1.gw(m_currentIndex);
            // A value of 0 or 122 ends the walk; -2 then makes every later MoveNext return false
            // at once.
            if (0 == unitType || 122 == unitType)
                {
                m_currentIndex = -2;
                return false;
                }
            return true;
        }

        public Unit Current
        {
            get
            {
                int index = m_currentIndex;
                // Null before the first MoveNext and after the end.
                if (index < 0)
                    return null;
                return new Unit(index);
            }
        }
    }
}
