using System;
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract class ModelEntity : ConsensusItem
	{
		protected unsafe ModelEntity(Cif.SDK.ConsensusItem* native) : base(native)
		{
		}

		public unsafe DgnPlatformNET.Elements.Element Element
		{
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** nativeSlot = &m_native)
				{
					Cif.SDK.ConsensusItem* native = *nativeSlot;
					DgnPlatform.ElementHandle* elementHandle = global::Module1.btv(native);
					nint modelRef = new IntPtr((void*)global::Module1.btu(elementHandle));
					nint elementRef = new IntPtr((void*)global::Module1.btt(elementHandle));
					// Both references come from the same element handle, so the element and model
					// always match.
					DgnPlatformNET.Elements.Element result = DgnPlatformNET.Elements.Element.GetFromElementRefAndModelRef(elementRef, modelRef);
					// Keeps this wrapper reachable until the native handle calls above finish, so
					// its native item stays valid.
					GC.KeepAlive(this);
					return result;
				}
			}
		}
	}
}
