using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Hooks for lightweight struct members to answer null and read-only queries themselves. Both
    /// receive the owning instance data, the property data, the array index and the property value,
    /// so one handler can serve many members.
    /// </summary>
    public interface IHandleStructMemberDelegates
        {
        /// <summary>
        /// Handles the is null.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The prop value.</param>
        LWIsNullReturnValue HandleIsNull (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        /// <summary>
        /// Handles the is read only.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The prop value.</param>
        bool HandleIsReadOnly (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);
        }
    }
