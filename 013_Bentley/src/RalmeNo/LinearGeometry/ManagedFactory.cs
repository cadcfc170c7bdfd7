using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
	{
	/// <summary>
	/// This class is the managed factory for a linear geometry. 
	/// </summary>
	public partial class ManagedFactory
		{
        private static ManagedFactory m_Instance; //!< singleton instance

        private ManagedFactory()
			{
			}

        /// <summary>
        /// Returns an instance of the ManagedFactory object.
        /// </summary>
        /// <returns></returns>
		public static ManagedFactory GetInstance()
            {
            // The lazy creation is not synchronized, so concurrent first calls can create more
            // than one instance.
            if ( m_Instance == null)
                m_Instance = new ManagedFactory();

            return m_Instance;
            }
        }
	}
