namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Tools are created by command name, and each call yields a new instance.
    /// </summary>
    public interface IEditToolFactory
    {
        /// <summary>
        /// Get a new instance of an <see cref="IEditTool"/> for a specific command
        /// </summary>
        /// <param name="commandName">name of the command</param>
        IEditTool GetNewEditTool( string commandName, bool multiSpaceMode );
    }
}
