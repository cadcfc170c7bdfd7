namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A self validation interface that allows to check references against persistence.
	/// </summary>
	public interface ICheckIntegrityReporter
	{
		///<summary>
		/// Self validation method that verify references against persistence. It works against the framework. 
		/// If one want to search the db, it is possible to use the real file name instead the dynamic file name or to use queries.
		/// </summary>
		void CheckIntegrity(ModelIntegrityReport report);

		///<summary>
		/// Self repair method that performs rules and basic repair tasks
		/// </summary>
		/// <returns></returns>
		ReparationStatus Repair();

		/// <summary>
		/// If null, specified that this ICheckIntegrityReporter has a no official status yet.
		/// </summary>
		bool IsCertified { get; }
	}
}
