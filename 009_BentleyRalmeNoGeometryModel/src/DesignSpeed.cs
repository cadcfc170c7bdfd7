using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    ///<summary>
    ///This class is a demo to show a way to attach value to a station range.
    /// Conststraing not yet expressed: 
    /// - there's no more than one end station of the preceding range per station,  
    /// - there is only one begining station per design speed range 
    /// </summary>
    public class DesignSpeed : Entity 
    {
        /// <summary>
        /// Start and end stations of the speed range. No order between them is enforced.
        /// </summary>
        double m_start;
     double m_end;

        /// <summary>
        /// Parameterless constructor used by AddOn serialization mechanism
        /// </summary>
        DesignSpeed()
        {

        }
        internal static  DesignSpeed Create()
        {
            return new DesignSpeed();
        }

        /// <summary>
        /// Values are set through the properties, so the same path is used as for later edits.
        /// </summary>
        internal DesignSpeed(double start, double end)
        {
            Start = start;
            End = end;
        }
        public double Start 
        { 
            get 
            {
                return m_start;
            } 

            set
            {
                m_start = value;
            }
        }
        public double End 
        { 
            get 
            {
                return m_end;
            } 

            set
            {
                m_end = value;
            }
        }
        
    }
}
