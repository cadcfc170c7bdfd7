using System;
using Bentley.ECObjects.Database;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Allows specification of an ec instance instead of a path.
    /// </summary>
    public class InstanceIdDescriptor
        {
        uint m_objectSpaceID;
        string m_instanceId;

        /// <summary>
        /// Constructor for the class
        /// </summary>
        /// <param name="objectSpaceId">The object space id</param>
        /// <param name="instanceId">The instance id to query</param>
        public InstanceIdDescriptor (uint objectSpaceId, string instanceId)
            {
            m_objectSpaceID = objectSpaceId;
            m_instanceId = instanceId;
            }
        /// <summary>
        /// The Object Space
        /// </summary>
        public uint ObjectSpaceId { get { return m_objectSpaceID; } }
        /// <summary>
        /// The Instance Id
        /// </summary>
        public string InstanceID { get { return m_instanceId; } }
        }
    }
