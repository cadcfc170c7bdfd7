using System;

namespace BelneVel
{
	/// <summary>
	/// Constructing this class sets up logging first, so a failure while creating the shared
	/// instance can still be written to the log.
	/// </summary>
	public partial class SignsApp
	{
		// SINGLETON (SING) VARIABLE(S)

		// Instance of "PeltelinSigns" class 
		public static PeltelinSigns peltelinSigns;

		// CONSTRUCTOR(S) (CTOR)

		// Application Constructor
		public SignsApp()
		{
			try
			{
				// Logging has to be initialized before the shared instance is created, because the
				// catch below writes to this log.
				Common.LogUtility.Initialize("\\PeltelinSigns.Log", "\\CADManage");

				// Single instance of "PeltelinSigns" class 
				peltelinSigns = new();
			}
			catch (Exception ex)
			{
				// Errors are logged and swallowed, so the shared instance may stay null after a
				// failed start.
				Common.LogUtility.Log("Application - Application: " + ex.Message);
			}
		}
	}
}
