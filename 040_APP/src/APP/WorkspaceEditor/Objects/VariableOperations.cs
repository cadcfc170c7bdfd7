/*
 *  The VariableOperations enum defines the different operations that can be used when applying a
 *  configuration variable definition
 */
namespace APP.WorkspaceEditor.Objects {
	public enum VariableOperations {
		/// <summary>
		/// None is zero, so a default-initialized value means no operation.
		/// </summary>
		None = 0,
		Equals,
		EqualsIfUndefined,
		Append,
		Prepend,
		Lock,
		Unlock
	}
}
