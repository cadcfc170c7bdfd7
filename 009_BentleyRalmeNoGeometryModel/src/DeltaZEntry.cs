using Bentley.ECObjects;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Entry holder a directed distance. The passive parameter is a DeltaZParameter.
    /// </summary>
    public class DeltaZEntry : SignedDistanceEntry
    {

        internal static void Register(IECSchema schema)
        {
            ModelRelationshipInfoInstance.AddClass(schema, () => new DeltaZEntry());
        }

        protected DeltaZEntry() { }

        internal static DeltaZEntry Create()
        {
            return new DeltaZEntry();
        }

        /// <summary>
        /// Format defaults to 0 in every constructor except the one that takes it explicitly.
        /// </summary>
        internal DeltaZEntry(double deltaZ) : base(new DeltaZParameter(deltaZ), 0) { }
        internal DeltaZEntry(double deltaZ, int format) : base(new DeltaZParameter(deltaZ), format){ }
        internal DeltaZEntry(DeltaZParameter parameter) : base(parameter, 0) { }
        internal DeltaZEntry(DeltaZParameter parameter, bool holdParameter) : base(parameter, 0, holdParameter) { }

        /// <summary>
        /// Creates a new DeltaZ entry for use by the UI. 
        /// </summary>
        /// <param name="initialValue">The initial value for the new DeltaZ entry</param>
        /// <returns>A new DeltaZ entry with the initial value specified. There is no associated target entity</returns>
        public static DeltaZEntry CreateForUI(double initialValue)
        {
            return new DeltaZEntry(initialValue);
        }

        /// <summary>
        /// Unlike AreaEntry, a copy of this entry resets the format to 0 in both branches.
        /// </summary>
        protected override Entry Copy(bool preserveParameter)
        {
            if (!preserveParameter)
                return new DeltaZEntry(Parameter.Distance);
            else
                return new DeltaZEntry(Parameter, IsEntityHeld);
        }

        /// <summary>
        /// Points the entry at a new parameter object instead of changing the shared one, so
        /// earlier shallow copies keep their old value.
        /// </summary>
        internal void RenewParameter(double value)
        {
            SetReferencedObject(new DeltaZParameter(value));
        }

        #region public properties

        public DeltaZParameter Parameter
        {
            get
            {
                return ReferencedObject as DeltaZParameter;
            }
        }
        #endregion

        internal void SetParameter(DeltaZParameter parameter)
        {
            SetReferencedObject(parameter);
        }
    }
}
