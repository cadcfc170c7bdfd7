/*
 * Managed wrapper for a native key station. The DistanceAlong getter passes m_native, cast to the
 * native KeyStation type, to a Module1 function and keeps this object alive until that call
 * returns.
 */
using System;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract class KeyStation : ModelEntity
	{
        #region native
        protected internal unsafe KeyStation(Bentley.Cif.GeometryModel.SDK.KeyStation* native) : base((Bentley.Cif.SDK.ConsensusItem*)native)
		{}
		#endregion
		
        public unsafe double DistanceAlong
        {
         
            get
            {
                double ret = Module1.bqk((Bentley.Cif.GeometryModel.SDK.KeyStation*)m_native);
                System.GC.KeepAlive(this);
                return ret;
            }
            set { }
        }

        public virtual double Station
        {
         
            set{}
        }

    }
	
}
