using Bentley.RalmeNo.Common.RPC;
using System.ServiceModel;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary> 
    ///     Specifies if you allow a call to perform in a undoable manner asking
    ///    the user through the Presentation Rule Service if he or she really wants
    ///    to make changes in cases where the operation is undoable.
    /// </summary>
    /// <remarks>
    ///     Note that some geometry will not offer undo such as external
    ///    databases because it cannot be guaranteed that all other applications are
    ///    sharing knowledge about the undo stack, which will make it very hard
    ///    for large companies to offer true undo in their applications when they
    ///    introduce ViewpointTM Projects core technologies.
    ///
    ///     For backward compatibility the default behavior of a call is to prompt
    ///    the user with confirmation on changes for operations that supports
    ///    undo if the geometry supports undo for the specific operation.
    /// </remarks>
    public enum AllowEditingOptions
    { 
        /// <summary>
        /// First given option is the default option
        /// </summary> 
        Yes = 0, 
        /// <summary>
        /// Yes is 0, so a default-initialised value means "allow", which matches the documented
        /// default behaviour of prompting the user.
        /// </summary>
        No = 1,
    };
}
