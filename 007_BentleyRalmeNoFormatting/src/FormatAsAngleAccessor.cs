#region Using Directives

using Bentley.Collections;

#endregion Using Directives

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Encapsulates a Boolean indicating if a property should be formatted as an angle
    /// </summary>
    public class FormatAsAngleAccessor : NamedValueAccessor<FormatAsAngleAccessor, bool>
        {
        #region Constructor
        /// <summary>
        /// Carries a flag that says whether a property should be formatted as an angle.
        /// </summary>
        public FormatAsAngleAccessor()
            {
            }
        #endregion Constructor
        }
    }
