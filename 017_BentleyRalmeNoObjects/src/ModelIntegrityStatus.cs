namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// The status of a ModelIntegrityReport.
	/// </summary>
	public enum ModelIntegrityStatus
	{
		/// <summary>
		/// Valid instance.
		/// </summary>
		Correct = 0,
		/// <summary>
		/// Obsolete instance.
		/// </summary>
		Obsolete = 1,
		/// <summary>
		/// Instance with warning.
		/// </summary>
		HasWarning = 2,
		/// <summary>
		/// Corrupted instance.
		/// </summary>
		IsCorrupted = 3,
		Abnormal = IsCorrupted,
		Warning = HasWarning,
		Corrupt = IsCorrupted,
		Corrupted = IsCorrupted,
		Error = IsCorrupted
	}
}
