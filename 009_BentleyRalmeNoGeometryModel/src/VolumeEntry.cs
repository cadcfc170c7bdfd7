namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Model.Attributes;
    using Bentley.RalmeNo.Objects;

    /// <summary>
    /// Relationship-based entry for <see cref="VolumeParameter"/>.
    /// </summary>
    public class VolumeEntry : BaseDoubleEntry, IFormatFlagsProvider
    {
        /// <summary>
        /// Name of the integer property that stores the display format flags; Register, the
        /// constructors and the Format accessors all use this key, so it must stay in step with the
        /// schema.
        /// </summary>
        private const string PROP_Format = "Format";

        internal static void Register(ECObjects.Schema.IECSchema schema)
        {
            // Registers the class with the schema and supplies a factory so the model can
            // instantiate entries through the protected constructor.
            var baseRelationshipInstance = ModelRelationshipInfoInstance.AddClass<VolumeEntry>(
                schema,
                () => new VolumeEntry());

            baseRelationshipInstance.AddProperty(PROP_Format, ECObjects.ECObjects.IntegerType);
        }

        /// <summary>
        /// Constructor for the custom instantiation mechanism.
        /// </summary>
        protected VolumeEntry()
        { }

        internal static VolumeEntry Create()
        {
            return new VolumeEntry();
        }

        #region Construction

        /// <summary>
        /// Constructor. NOTE: You do not need to Relate() or Attach. It will automatically be done.
        /// </summary>
        /// <param name="volume">Volume</param>
        internal VolumeEntry(double volume)
            : this(volume, 0)
        { }

        /// <summary>
        /// Builds a new VolumeParameter from the raw value and holds it, so the entry owns a
        /// parameter that no other entry shares.
        /// </summary>
        internal VolumeEntry(double volume, int format)
            : base(new VolumeParameter(volume), true)
        {
            SetIntProperty(PROP_Format, format);
        }

        internal VolumeEntry(VolumeParameter parameter, int format)
            : base(parameter, true)
        {
            SetIntProperty(PROP_Format, format);
        }

        /// <summary>
        /// Lets the caller choose whether the parameter is held; ShallowCopy passes the original
        /// entry's held state so the copy relates to the parameter the same way.
        /// </summary>
        internal VolumeEntry(VolumeParameter parameter, bool holdParameter, int format)
            : base(parameter, holdParameter)
        {
            SetIntProperty(PROP_Format, format);
        }

        /// <summary>
        /// Create a new VolumeEntry with an initial value.
        /// </summary>
        /// <param name="initialValue">Initial value</param>
        /// <returns>New VolumeEntry</returns>
        public static VolumeEntry CreateForUI(double initialValue)
        {
            return new VolumeEntry(initialValue);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the parameter for this entry. Note that modifications to the parameter found in this value are not observable on their own (modifications to parameter's value though will be).
        /// </summary>
        public VolumeParameter Parameter
        {
            get { return ReferencedObject as VolumeParameter; }
        }

        /// <summary>
        /// Gets or sets the value of this entry.
        /// </summary>
        public override double Value
        {
            // Value reads and writes through the referenced parameter, so every entry sharing that
            // parameter sees the change; a missing or non-volume reference throws here.
            get { return (ReferencedObject as VolumeParameter).Volume; }
            set { (ReferencedObject as VolumeParameter).Volume = value; }
        }

        #region IFormatFlagsProvider Members

        /// <summary>
        /// Explicit interface member that maps the generic format flags onto the Format property,
        /// so both names hit the same stored integer.
        /// </summary>
        int IFormatFlagsProvider.FormatFlags
        {
            get { return this.Format; }
            set { this.Format = value; }
        }

        #endregion

        #endregion

        #region Base Implementation

        /// <summary>
        /// Create an exact copy of this entry. Both the copy and the original entries will return equivalent <see cref="Entry.Value"/> as long as neither is modified directly. Can throw.
        /// </summary>
        /// <returns>New copy of the entry</returns>
        public override Entry ShallowCopy()
        {
            return Copy(true);
        }

        /// <summary>
        /// Create a copy of this entry that duplicates the underlying parameter. When the duplicated parameter is set the values of the other entry instances will remain as they were. Can throw.
        /// </summary>
        /// <returns>New copy of the entry with 'cloned' parameter</returns>
        public override Entry DeepCopy()
        {
            return Copy(false);
        }

        #endregion

        public int Format
        {
            get { return base.GetIntProperty(PROP_Format); }
            set { base.SetIntProperty(PROP_Format, value); }
        }

        /// <summary>
        /// True keeps the same parameter so both entries follow one value; false copies only the
        /// current volume into a fresh parameter, so later edits stay separate. The format is
        /// carried over in both cases.
        /// </summary>
        private Entry Copy(bool preserveParameter)
        {
            if (!preserveParameter)
            {
                return new VolumeEntry(this.Parameter.Volume, Format);
            }

            return new VolumeEntry(Parameter, base.IsEntityHeld, Format);
        }

        internal void SetParameter(VolumeParameter parameter)
        {
            SetReferencedObject(parameter);
        }
    }
}
