using Bentley.RalmeNo.Common;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Interface for getting named child entity
    /// </summary>
    public interface IGetChildEntity
    {
        /// <summary>
        /// Get named child entity by type
        /// </summary>
        /// <param name="name">entity name</param>
        /// <param name="type">entity type</param>
        /// <param name="parentEntity">parent entity</param>
        GeometricEntity GetChildEntityByName(string name, GeometricEntityType type, GeometricEntity parentEntity);
    }
}
