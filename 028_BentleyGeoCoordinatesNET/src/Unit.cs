/*
 * Wraps the pointer stored in m_csUnit for a given index and reports its base unit from the 16-bit
 * value at the start of that entry.
 */
using System;

namespace Bentley.GeoCoordinatesNET
    {
    public class Unit
        {
        internal unsafe cs_Unittab_* m_csUnit;

        internal unsafe Unit(int index)
            {
            m_csUnit = Module1.gw(index);
            GC.KeepAlive(this);
            }   // internal Unit()

        
        public unsafe UnitBase Base
            {
            get 
                {
                // Only 76 and 82 are recognized; every other value maps to UnitBase.Unknown.
                Int16 unitType = *(Int16*)m_csUnit;
                if (76 == unitType)
                    return UnitBase.Meter;
                else if (82 == unitType)
                    return UnitBase.UsSurveyFoot;
                else
                    return UnitBase.Unknown;
                }
            }   //  Base
        }   // public class Unit
    }
