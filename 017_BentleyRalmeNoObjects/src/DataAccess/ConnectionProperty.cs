using System;

namespace Bentley.RalmeNo.Objects.DataAccess
{
	/// <summary>
	/// Defines constants for CIF connection properties.
	/// </summary>
	[Flags]
	public enum ConnectionProperty
	{
		/// <summary>
		/// Open the ECDB using the specified location.
		/// </summary>
		Location = 0,
		/// <summary>
		/// Open the ECDB using the active source.
		/// </summary>
		UseActiveConnection = 1,
		/// <summary>
		/// Open the ECDB for ReadOnly access.
		/// </summary>
		ReadOnly = 2
	}
}
