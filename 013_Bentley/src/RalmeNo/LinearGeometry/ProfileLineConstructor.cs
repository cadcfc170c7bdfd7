using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// A factory class that creates <see cref="ProfileLine"/> objects closely matching with VBA CRV Collection methods:
    /// </summary>
    public partial class ProfileLineConstructor
    { }
}
