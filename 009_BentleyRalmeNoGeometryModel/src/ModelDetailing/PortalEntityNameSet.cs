using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
    /// <summary>
    /// Named set of portal entities kept in the detailing model.
    /// </summary>
    public class PortalEntityNameSet : NamedEntitySetReferencing
    {
        private PortalEntityNameSet() { }
        /// <summary>
        /// Creates a PortalEntityNameSet.
        /// </summary>
        /// <returns></returns>
        internal static PortalEntityNameSet Create()
        {
            return new PortalEntityNameSet();
        }
        /// <summary>
        /// Creates a PortalEntity in the given <see cref="GeometricSpace"/> and adds it to this set under the given name.
        /// </summary>
        /// <param name="name">Assigned to the PortalEntity's Name property.</param>
        /// <param name="geomSpace">This is not a linear resource.  It must be used to give context for valid child geometric elements.  Also, the portal is a continious geometry feature.</param>
        /// <returns></returns>
        internal PortalEntity Add(string name, GeometricSpace geomSpace)
        {
            // The geometric space becomes the portal's context, and the set stores the portal
            // under the given name. The name set decides what happens on a duplicate name.
            PortalEntity newEntity = new PortalEntity(geomSpace);
            return Add(name, newEntity) as PortalEntity;
        }
    }
}
