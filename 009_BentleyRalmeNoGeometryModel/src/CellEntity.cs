/*
 * Abstract base for geometric entities that expose a Geometry.CellElement and can produce copies
 * of themselves through Clone.
 */
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
    {
    public abstract class CellEntity : GeometricEntity
        {
        public CellEntity(bool assignNewSyncId) : base(assignNewSyncId)
            { }

        public abstract Geometry.CellElement CellElement
            {
            get;
            }

        public abstract CellEntity Clone();
        }
    }
