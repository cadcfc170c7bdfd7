/*
 * Holds the data for one column of an alignment grid: a name, an active flag, a speed index and an
 * end-column flag. Create and the private parameterless constructor give an empty instance with an
 * empty name and default values. The internal constructor sets all four values at once, and the
 * speed index and end flag can be changed afterwards only from inside the assembly.
 */
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Model;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This class is used to create a list of column to display in an alignment grid
    /// </summary>
    public class SpeedColumn:Entity
    {
        /// <summary>
        /// Gives an empty column with an empty name, index 0 and both flags false, which a caller
        /// then fills through the setters.
        /// </summary>
        internal static SpeedColumn Create()
        {
           return new SpeedColumn();
        }
        public string ColumnName
        {
            get
            {
                return m_name;
            }
            set
            {
                m_name = value;
            }

        }
        SpeedColumn()
        {
        }
        /// <summary>
        /// Assigns all four values directly; the name is not checked, so a null name is stored as
        /// given.
        /// </summary>
        internal SpeedColumn(int speedIndex, String columnName, bool endColumn, bool currentlyActive)
        {
            m_name = columnName;
            m_currentlyActive = currentlyActive;
        
             m_speedIndex = speedIndex;
            m_endColumn = endColumn;
        }

        public bool CurrentlyActive
        {
            get
            {
                return m_currentlyActive;
            }
            set
            {
                m_currentlyActive = value;
            }

        }
        /// <summary>
        /// Changed only from inside the assembly; the code here sets no range for it.
        /// </summary>
        public int SpeedIndex 
        { 
            get
            {
                return m_speedIndex;
            }
            
            internal set 
            { 
                m_speedIndex = value;
            } 
           
        }

        
    
        public bool EndColumn    
        { 
            get 
            {
                return m_endColumn;
            } 
            
            internal set 
            {
                m_endColumn = value;
            } 
        }
    

         /// <summary>
         /// Starts as an empty string, so ColumnName is not null until a caller assigns null.
         /// </summary>
         string m_name = String.Empty;
        bool m_endColumn;

        bool m_currentlyActive;

        private int m_speedIndex;


    }
}
