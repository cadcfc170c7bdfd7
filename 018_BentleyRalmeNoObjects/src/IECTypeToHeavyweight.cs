using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Lets us convert from ECInstance types to Heavyweight type
    /// </summary>
    public interface IECTypeToHeavyweight
        {
        /// <summary>
        /// Gets the heavyweight.
        /// </summary>
        IECType GetHeavyweight();
        }
    }
