using System;

/*
 *  The ConfigVarLevels enum defines the semi-hierarchical scoping levels of configuration variables.
 */
namespace APP.WorkspaceEditor {
	/// <summary>
	/// Explicit values keep Environment and Predefined below System at zero, so renumbering changes
	/// numeric comparisons.
	/// </summary>
	internal enum ConfigVarLevels {
		Environment = -2,
		Predefined = -1,
		System = 0,
		Application = 1,
		Site = 2,
		Project = 3,
		User = 4
	}
}
