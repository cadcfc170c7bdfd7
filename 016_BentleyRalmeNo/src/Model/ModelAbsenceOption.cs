using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Chooses the action when a schema is missing from ECManager. OK only checks presence,
    /// CreateNewIfNotReadOnly creates nothing in read-only mode, and Error reports the missing
    /// schema to the user.
    /// </summary>
    internal enum ModelAbsenceOption
    {
        /// <summary>return whether schema is present in ECManager, don't report</summary>
        OK,
        /// <summary>Create a new schema in ECManager</summary>
        CreateNew,
        /// <summary>Create a new schema in ECManager if ECManager is not set to read-only mode</summary>
        CreateNewIfNotReadOnly,
        /// <summary>Throw an error dialog informing the schema is not avalaible</summary>
        Error
    }
}
