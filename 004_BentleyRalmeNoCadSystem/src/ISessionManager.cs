using System;

using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Busy cursor calls count levels, so every StartBusyCursor needs a matching StopBusyCursor or
    /// the cursor stays busy. Preference paths also come from IPreferencesPathProvider.
    /// </summary>
    public interface ISessionManager : IPreferencesPathProvider
    {
        /// <summary>
        /// Subscribe to notification when the dgn is modified.
        /// </summary>
        event ModelChangeEventHandler ModelChangeEvent;
        /// <summary>
        /// Subscribers that hold state tied to the open design file get notice of its exit here.
        /// </summary>
        event ExitDesignFileEventHandler ExitDesignFileEvent;
        /// <summary>
        /// Raised for a new design file, with its details in NewDesignFileEventArgs.
        /// </summary>
        event EventHandler<NewDesignFileEventArgs> NewDesignFileEvent;
        
        RepositoryConnection GetActiveCADModelConnection();

        /// <summary>
        /// Cause the current command to restart.
        /// </summary>
        void RestartCurrentCommand();

        /// <summary>
        /// Set the current command name.
        /// </summary>
        /// <param name="commandName">The new command name.</param>
        void SetCurrentCommandName( string commandName );

        /// <summary>
        /// Save the user preferences.
        /// </summary>
        /// <param name="instance">The instance to be saved.</param>
        void SaveUserPreferences( IECInstance instance );

        /// <summary>
        /// Load the user preferences.
        /// </summary>
        /// <param name="ecClass">The enriched class used to find the right preferences.</param>
        /// <returns>The new loaded preferences.</returns>
        IECInstance LoadUserPreferences( IECClass ecClass );

        /// <summary>
        /// Show the completion bar using the passed message.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <returns>The completion bar used.</returns>
        ICompletionBar ShowCompletionBar( string message );

        /// <summary>
        /// Start one level of a busy cursor.
        /// </summary>
        void StartBusyCursor();

        /// <summary>
        /// Stops one level of a busy cursor.
        /// </summary>
        void StopBusyCursor();

        /// <summary>
        /// Compare this count before and after a step to see whether the step wrote any messages.
        /// </summary>
        int NumMessageCenterMessages { get; }


        /// <summary>
        /// Add the provided IEditActionSource to the list of EditActionSources that will be consulted when the user do a context menu ( right click ).
        /// </summary>
        /// <param name="source">The EditActionSource to add.</param>
        void AddEditActionSource( IEditActionSource source );

        /// <summary>
        /// Remove the listener with RemoveMessageCenterListener, passing the same instance.
        /// </summary>
        void AddMessageCenterListener( IMessageCenterListener listener );
        void RemoveMessageCenterListener( IMessageCenterListener listener );
        void SetCoordinateFormat( CoordinateFormat format );
        /// <summary>
        /// Saving and loading current settings form a pair keyed by ECClass. This pair is separate
        /// from the user preferences pair above.
        /// </summary>
        void SaveCurrentSettingsInstance( IECInstance instance );
        IECInstance LoadCurrentSettings( IECClass ecClass );

        /// <summary>  Test whether the session manager is considered to be in active-reference mode or not. </summary>
        /// <returns> True if in active-reference mode, false if not.</returns>
        /// <remarks> True if the reference files command is active and the model is active-reference or a
        ///            referenced model is active.</remarks>
        bool IsInActiveReferenceMode { get; }


        void ProcessDependencies();

        void Exit();
        void Close();
        /// <summary>
        /// Check before showing messages or dialogs; when it returns false, no GUI feedback is
        /// given.
        /// </summary>
        bool AllowedToGiveGuiFeedback();
    }
}
