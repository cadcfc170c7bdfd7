using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base class for the error adapters used by IDTMSource and DTMEntity implementors
    /// </summary>
    public abstract class DTMEntityErrorAdapter
    {
        /// <summary>
        /// Adds the given status to the adapter's DTM or entity
        /// </summary>
        public abstract void AddObjectStatus
            (uint              tag, 
             ObjectStatus      objectStatus);
        /// <summary>
        /// Adds a new status to the adapter's DTM or entity
        /// </summary>
        public abstract ObjectStatus AddObjectStatus
            (string                                 applicationId,
             ObjectStatusCategory.ObjectStatusCategoryType errorType, 
             uint                                   errorTag,
             string                                 objectName,
             string                                 shortMessage, 
             string                                 longMessage);
        /// <summary>
        /// Removes the status stored under this tag; tags such as 100, 200, 500, 700 and 800 mark
        /// different kinds of error.
        /// </summary>
        public abstract void RemoveObjectStatus
            (uint tag, 
             IObjectTracker objectSpace);
        public abstract ObjectStatus GetObjectStatus
            (uint tag);
        /// <summary>
        /// Adds a new status to the adapter's DTM or entity with a geometry location
        /// </summary>
        public abstract ObjectStatus AddGeometricObjectStatus
            (string                                  applicationId,
             ObjectStatusCategory.ObjectStatusCategoryType errorType,
             uint                                    errorTag,
             string                                  objectName,
             string                                  shortMessage,
             string                                  longMessage, 
             Bentley.GeometryNET.DPoint3d            spriteLocation,
             GeometricSpace                          geometricSpace);
    }
}
