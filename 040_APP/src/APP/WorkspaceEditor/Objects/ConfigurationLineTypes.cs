/*
 *  The ConfigurationLineTypes enum defines the different types of lines that are
 *  supported in a configuration file
 */
namespace APP.WorkspaceEditor.Objects {
	public enum ConfigurationLineTypes {
		/// <summary>
		/// None is zero, the default value; Lock and Unlock here are line kinds, separate from the
		/// VariableOperations members with the same names.
		/// </summary>
		None = 0,
		Error,			// #error
		Stop,			// #stop
		If,				// #if
		Ifdef,			// #ifdef
		Ifndef,			// #ifndef
		Else,			// #else
		Elif,			// #elif
		Endif,			// #endif
		Undef,			// #undef
		Include,		// #include
		Comment,		// #! <comment>
		Definition,		// Variable Definition
		Lock,			// Variable Lock
		Unlock,			// Variable Unlock
		Level			// Configuration Level (Base)
	}
}
