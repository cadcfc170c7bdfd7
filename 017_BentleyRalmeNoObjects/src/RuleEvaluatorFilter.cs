namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate that tells whether a rule is filtered during rule evaluation.
	/// </summary>
	/// <param name="rule">The rule.</param>
	/// <returns></returns>
	public delegate bool RuleEvaluatorFilter(object rule);
}
