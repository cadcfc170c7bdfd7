using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Interface for an EC Class to provide more meta data about its parents.
    /// </summary>
    public interface IECClassNullDelegate
        {
        /// <summary>
        /// A delegate that can be used to nullify this LightweightClass in a LightweightProperty that uses it.
        /// </summary>
        IsNullDelegate IsNullDelegate { get; }
        }
    }
