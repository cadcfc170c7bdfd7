using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.CadSystem.Interfaces;

namespace Bentley.RalmeNo.Model
{
	/// <summary>
	/// ImplicitDgnEntityBase for implicit geometry over dgn interface
	/// </summary>
	public abstract class ImplicitDgnEntityBase
	{
        /// <summary>
        /// Constructor for ImplicitDgnEntityBase
        /// </summary>
        protected ImplicitDgnEntityBase()
		{
		}

		internal static ImplicitDgnEntityBase Create()
		{
			// This type is never built through Create; any call fails at once.
			throw new Exception("Should never be called");
		}
	}
}
