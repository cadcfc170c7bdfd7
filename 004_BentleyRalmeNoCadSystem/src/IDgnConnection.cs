using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Connection to a dgn file and its object space.
    /// </summary>
    public interface IDgnConnection
        {
        /// <summary>
        /// Opens the connection.
        /// </summary>
        bool OpenConnection ();

        /// <summary>
        /// Closes the connection.
        /// </summary>
        bool CloseConnection ();

        /// <summary>
        /// IDGNConnection method to determine file name.
        /// </summary>
        string FileName { get; }

        /// <summary>
        /// IDGNConnection method to determine object space.
        /// </summary>
        IObjectSpace ObjectSpace { get; }
        }
    }
