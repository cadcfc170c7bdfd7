namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Valid values for the status of a rule processing.
	/// </summary>
	public enum RuleProcessingStatus
	{
		/// <summary>
		/// The rule was accepted.
		/// </summary>
		Accepted = 0,
		/// <summary>
		/// The rule was rejected.
		/// </summary>
		Rejected = 1,
		/// <summary>
		/// The processing was stopped.
		/// </summary>
		Stopped = 2,
		/// <summary>
		/// A circular dependency was detected.
		/// </summary>
		CircularDependency = 3,
		Ok = Accepted,
		CheckStopped = Stopped,
		ExceptionEncountered = 4,
		LoopSequence = 5,
		// The names the civil model's rules return (016, 009).
		Successful = Accepted,
		Success = Accepted,
		Error = Rejected,
		Failure = Rejected,
		Failed = Rejected,
		// Results of the civil geometry model's rules that are neither accepted nor a rejection of the changes:
		// a rule that can be repaired, a change the rule does not handle, a failure the rule is not to blame for.
		Repairable = 6,
		UnsupportedFunction = 7,
		InculpableFailures = 8
	}
}
