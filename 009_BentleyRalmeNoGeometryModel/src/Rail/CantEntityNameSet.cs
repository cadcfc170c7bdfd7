using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.Rail
{
    /// <summary>
    /// Named set that holds the CantEntity objects of a geometric model, keyed by name.
    /// </summary>
    public sealed class CantEntityNameSet : NamedEntitySetReferencing
    {

        private CantEntityNameSet() : base()
        {
        }

        internal static CantEntityNameSet Create()
        {
            return new CantEntityNameSet();
        }

        /// <summary>
        /// Builds the entity and registers it under the name; the result is whatever the base Add
        /// returns, cast back to CantEntity.
        /// </summary>
        internal CantEntity Add(string name, GeometricModel geomModel, ILinearEntity2dFactory factory, LinearEntity2dInPlan alignment, RalmeNo.GeometryModel.DistanceDefinition distanceDefintion)
        {
            return Add(name, new CantEntity(geomModel, factory, alignment, distanceDefintion)) as CantEntity;
        }

        /// <summary>
        /// Get all CantEntities in the set
        /// </summary>
        public IEnumerable<CantEntity> CantEntities
        {
            get
            {
                // Any member that is not a CantEntity makes this cast throw while enumerating.
                foreach (CantEntity cantEntity in this)
                    yield return cantEntity;
            }
        }

        /// <summary>
        /// Gets the CantEntity with the supplied name if it exists.
        /// </summary>
        /// <param name="name">name of the object to check for.</param>
        /// <returns>null if CantEntity with name is not in this set.</returns>
        public CantEntity GetCantEntityByName(string name)
        {
            // Returns null both when the name is absent and when the stored object is not a
            // CantEntity.
            return Get(name) as CantEntity;
        }
    }
}
