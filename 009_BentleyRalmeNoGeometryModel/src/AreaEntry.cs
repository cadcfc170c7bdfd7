using Bentley.ECObjects;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Entry holder for an area value.
    /// The passive parameter is an AreaParameter.
    /// </summary>
    public class AreaEntry : BaseDoubleEntry, IFormatFlagsProvider
    {
        /// <summary>
        /// Registers the class in the schema with an integer Format property that stores the
        /// display format flags.
        /// </summary>
        internal static void Register(IECSchema schema)
        {
            ModelRelationshipInfoInstance.AddClass(schema, () => new AreaEntry()).AddProperty(PROP_Format, ECObjects.ECObjects.IntegerType);
        }
        const string PROP_Format = "Format";

        protected AreaEntry() { }

        internal static AreaEntry Create()
        {
            return new AreaEntry();
        }

        /// <summary>
        /// Format defaults to 0.
        /// </summary>
        internal AreaEntry(double areaValue) : this(areaValue, 0) { }

        /// <summary>
        /// Passing true holds the new AreaParameter, so this entry owns it.
        /// </summary>
        internal AreaEntry(double areaValue, int format)
            : base(new AreaParameter(areaValue), true)
        {
            SetIntProperty(PROP_Format, format);
        }
        internal AreaEntry(AreaParameter areaParameter, int format) : base(areaParameter, true)
        {
            SetIntProperty(PROP_Format, format);
        }

        internal AreaEntry(AreaParameter areaParameter, bool holdParameter, int format)
            : base(areaParameter, holdParameter)
        {
            SetIntProperty(PROP_Format, format);
        }

        /// <summary>
        /// Creates a new area entry for use by the UI. 
        /// </summary>
        /// <param name="initialValue">The initial value for the new area entry</param>
        /// <returns>A new area entry with the initial value specified. There is no associated target entity</returns>
        public static AreaEntry CreateForUI(double initialValue)
        {
            return new AreaEntry(initialValue);
        }

        #region public property

        /// <summary>
        /// Null when the referenced object is not an AreaParameter.
        /// </summary>
        public AreaParameter Parameter
        {
            get
            {
                return ReferencedObject as AreaParameter;
            }
        }

        /// <summary>
        /// Value reads and writes the referenced AreaParameter directly; a missing parameter throws
        /// NullReferenceException.
        /// </summary>
        public override double Value
        {
            get
            {
                return (ReferencedObject as AreaParameter).Area;
            }
            set
            {
                (ReferencedObject as AreaParameter).Area = value;
            }
        }

        /// <summary>
        /// Explicit interface member that forwards to Format, so both always hold the same stored
        /// value.
        /// </summary>
        int IFormatFlagsProvider.FormatFlags
        {
            get
            {
                return Format;
            }
            set
            {
                Format = value;
            }
        }

        public int Format
        {
            get
            {
                return GetIntProperty(PROP_Format);
            }
            set
            {
                SetIntProperty(PROP_Format, value);
            }
        }

        #endregion

        /// <summary>
        /// Copy entry referencing the same target entity as this
        /// </summary>
        /// <returns>New entry or derivation</returns>
        public override Entry ShallowCopy()
        {
            return Copy(true);
        }

        /// <summary>
        /// Copy entry with new deep copy of any target entity
        /// </summary>
        /// <returns>New entry or derivation</returns>
        public override Entry DeepCopy()
        {
            return Copy(false);
        }

        /// <summary>
        /// A deep copy builds a fresh parameter from the area value; a shallow copy shares the same
        /// parameter and keeps this entry's held state. Format is copied in both cases.
        /// </summary>
        private Entry Copy(bool preserveParameter)
        {
            if (!preserveParameter)
                return new AreaEntry(Parameter.Area, Format);
            else
                return new AreaEntry(Parameter, IsEntityHeld, Format);
        }
        /// <summary>
        /// Replaces the referenced parameter in place, so other entries sharing the old parameter
        /// no longer see this entry's changes.
        /// </summary>
        internal void SetParameter(AreaParameter parameter)
        {
            SetReferencedObject(parameter);
        }
    }
}
