using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Interface for an EC Class to provide its unsubstituted type when acting as a Substitute.
    /// </summary>
    public interface IECClassSubstitute
        {
        /// <summary>
        /// Access to the ECClass this LightweightClass implements for a Substitute.
        /// </summary>
        LightweightClass RealClass { get; }
        }
    }
