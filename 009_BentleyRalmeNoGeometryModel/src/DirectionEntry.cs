using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UnitSystem;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Entry that holds direction (azimuth) value.
    /// </summary>
    public class DirectionEntry : BaseDoubleEntry
    {
        #region Internal functions.

        /// <summary>
        /// Register the DirectionEntity ECClass to the Model schema.
        /// </summary>
        /// <param name="schema">Schema to register the class to.</param>
        internal static void Register(IECSchema schema)
        {
            var directionParameterRelationship = ModelRelationshipInfoInstance.AddClass<DirectionEntry>(schema, (() => new DirectionEntry()));
        }

        /// <summary>
        /// Default constructor.
        /// Required for ECInstanceList.
        /// </summary>
        protected DirectionEntry() { }

        /// <summary>
        /// Function used by reflection to create new instances of this class.
        /// </summary>
        /// <returns>New DirectionEntry instance.</returns>
        internal static DirectionEntry Create()
        {
            return new DirectionEntry();
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Creates and holds its own DirectionParameter from a raw value. CreateForUI and deep copy
        /// both use this constructor.
        /// </summary>
        internal DirectionEntry(double directionValue) : base(new DirectionParameter(directionValue), true)
        {
        }

        internal DirectionEntry(DirectionParameter directionParameter) : base(directionParameter, true)
        {
        }

        /// <summary>
        /// holdParameter is passed to the base. A shallow copy passes the source's IsEntityHeld
        /// here so the copy holds the parameter the same way the source does.
        /// </summary>
        internal DirectionEntry(DirectionParameter directionParameter, bool holdParameter) : base(directionParameter, holdParameter)
        {
        }

        /// <summary>
        /// Create a direction entry for UI client.
        /// </summary>
        public static DirectionEntry CreateForUI(double initialValue)
        {
            return new DirectionEntry(initialValue);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Handling of the Direction Value.
        /// Data is held as Direction Entity property.
        /// </summary>
        public override double Value
        {
            get
            {
                // Requires a DirectionParameter as the referenced object. Otherwise the cast
                // yields null and the access throws.
                return (ReferencedObject as DirectionParameter).Direction;
            }
            set
            {
                (ReferencedObject as DirectionParameter).Direction = value;
            }
        }

        #endregion

        #region Public methods

        public void AssignFrom(DirectionEntry fromEntry)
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

        /// <summary>
        /// true shares this entry's parameter, so both entries read and write one direction. false
        /// copies only the number into a new parameter held by the copy.
        /// </summary>
        Entry Copy(bool preserveParameter)
        {
            if (!preserveParameter)
                return new DirectionEntry(this.Parameter.Direction);

            return new DirectionEntry(this.Parameter, this.IsEntityHeld);
        }

        /// <summary>
        /// Direction Parameter associated with the DirectionEntry.
        /// </summary>
        public DirectionParameter Parameter
        {
            get
            {
                return ReferencedObject as DirectionParameter;
            }
        }

        #endregion

        #region Internal methods

        /// <summary>
        /// Internal.
        /// To be used only by Parameter management code within CIF.
        /// </summary>
        internal void SetParameter(DirectionParameter parameter)
        {
            // Points the entry at another parameter. Other entries sharing the previous parameter
            // keep it.
            SetReferencedObject(parameter);
        }

        #endregion
    }
    
}
