namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Indicates that the object can be assigned another object of same type
    /// </summary>
    public interface IAssignable
        {
        /// <summary>
        /// Copies state from assignFrom into this object; implementations decide which source types
        /// they accept.
        /// </summary>
        void Assign (object assignFrom);
        }
    }
