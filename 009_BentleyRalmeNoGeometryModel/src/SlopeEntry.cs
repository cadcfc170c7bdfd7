using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UnitSystem;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Entry that holds slope value.
    /// </summary>
    public class SlopeEntry : BaseDoubleEntry, IFormatFlagsProvider
    {
        /// <summary>
        /// Name of the integer EC property that stores the display format. Register adds it to the
        /// class and Format reads and writes it, so the two names must stay equal.
        /// </summary>
        const string PROP_Format = "Format";

        #region Internal functions.

        /// <summary>
        /// Register the Slope Entry ECClass to the Model schema.
        /// </summary>
        /// <param name="schema">Schema to register the class to.</param>
        internal static void Register(IECSchema schema)
        {
            var slopeParameterRelationship = ModelRelationshipInfoInstance.AddClass<SlopeEntry>(schema, (() => new SlopeEntry()));
            // Adds the Format property to the schema class, so each instance stores a format
            // alongside its slope.
            slopeParameterRelationship.AddProperty(PROP_Format, ECObjects.ECObjects.IntegerType);
        }

        /// <summary>
        /// Default constructor.
        /// Required for ECInstanceList.
        /// </summary>
        protected SlopeEntry() { }

        /// <summary>
        /// Function used by reflection to create new instances of this class.
        /// </summary>
        /// <returns>New SlopeEntry instance.</returns>
        internal static SlopeEntry Create()
        {
            return new SlopeEntry();
        }

        #endregion

        #region Constructors

        internal SlopeEntry(double slope) : base(new SlopeParameter(slope), true)
        {
        }

        internal SlopeEntry(double slope, int format)
            : base(new SlopeParameter(slope), true)
        {
            // Format is set only after the base constructor has created and attached the
            // parameter.
            SetIntProperty(PROP_Format, format);
        }

        internal SlopeEntry(SlopeParameter parameter) : base(parameter, true)
        {
        }

        internal SlopeEntry(SlopeParameter parameter, bool holdParameter) : base(parameter, holdParameter)
        {
        }

        /// <summary>
        /// Create an SlopeEntry for UI clients.
        /// </summary>
        public static SlopeEntry CreateForUI(double initialValue)
        {
            return new SlopeEntry(initialValue);
        }

        #endregion
       
        #region Properties

        /// <summary>
        /// Format is stored on the entry, not on the SlopeParameter. Entries sharing one parameter
        /// can therefore show the slope in different formats.
        /// </summary>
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

        /// <summary>
        /// Handling of the Slope Value.
        /// Data is held as Slope Entity property.
        /// </summary>
        public override double Value
        {
            get
            {
                return (ReferencedObject as SlopeParameter).Slope;
            }
            set
            {
                (ReferencedObject as SlopeParameter).Slope = value;
            }
        }

        /// <summary>
        /// Exposes Format through IFormatFlagsProvider. Both names reach the same stored integer.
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

        public SlopeParameter Parameter
        {
            get
            {
                return ReferencedObject as SlopeParameter;
            }
        }
        #endregion

        #region public functions

        public void AssignFrom(SlopeEntry fromEntry)
        {
           Assign(fromEntry);
        }

        public override Entry ShallowCopy()
        {
            return Copy(true);
        }

        public override Entry DeepCopy()
        {
            return Copy(false);
        }

        Entry Copy(bool preserveParameter)
        {
            SlopeEntry newEntry;
            
            // A shallow copy shares the parameter and the held flag. A deep copy gets a new
            // parameter with the same slope.
            if(preserveParameter)
                newEntry = new SlopeEntry(this.Parameter, this.IsEntityHeld);
            else
                newEntry = new SlopeEntry(this.Parameter.Slope);

            // Neither constructor used above takes a format, so it is copied explicitly. Both
            // shallow and deep copies keep the source's format.
            newEntry.Format = this.Format;
            return newEntry;
        }

        #endregion

        #region Internal methods

        /// <summary>
        /// Internal.
        /// To be used only by Parameter management code within CIF.
        /// </summary>
        internal void SetParameter(SlopeParameter parameter)
        {
            // Replaces only the parameter. Format stays with the entry.
            SetReferencedObject(parameter);
        }

        #endregion
    }
    
}
