using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// The StationEntry class is an convenience class used to simplify and thus reduce the knowledge required
    /// for working with the <see cref="StationParameter"/> class. Objects of type <see cref="LinearEntity"/> and
    /// <see cref="LinearEntity2d"/> need items of type <see cref="StationParameter"/> are originof control for their
    /// position. This class provides access to the Station value without requiring any knoweledge of the
    /// underlying storage.
    /// </summary>
    public class StationEntry : BaseDoubleEntry
        {
        internal static void Register(IECSchema schema)
            {
            // The schema factory uses the default constructor, so instances built this way start
            // with no StationParameter of their own.
            ModelRelationshipInfoInstance.AddClass<StationEntry> (
                schema,
                () => { return new StationEntry(); }
            );
            }

        /// <summary>
        /// The default constructor - this should never be used
        /// carries no requirement that the <see cref="StationParameter"/> exist.
        /// </summary>
        protected StationEntry()
            : base()
            { }

        /// <summary>
        /// Like the schema factory, this builds an entry with no StationParameter; SetParameter can
        /// attach one afterwards.
        /// </summary>
        internal static StationEntry Create()
            {
            return new StationEntry();
            }

        /// <summary>
        /// This holding constructor is used to create a new <see cref="StationEntry"/> object and
        /// holds the <see cref="StationParameter"/> contained.
        /// </summary>
        /// <param name="station">The value to be placed in the station parameter.</param>
        /// <param name="linearEntity">The <see cref="LinearEntity"/> object for which a
        /// pass-through parameter does <b>not</b> exist.</param>
        internal StationEntry (double station, LinearEntity linearEntity)
            : base (new StationParameter (station), true)
            { }

        /// <summary>
        /// This holding constructor is used to create a new <see cref="StationEntry"/> object and
        /// holds the <see cref="StationParameter"/> contained.
        /// </summary>
        /// <param name="station">The value to be placed in the station parameter.</param>
        /// <param name="linearEntity">The <see cref="LinearEntity2d"/> object for which a
        /// pass-through parameter does <b>not</b> exist.</param>
        /// <param name="holding">True to hold the <see cref="StationParameter"/> instance contained.
        /// False otherwise.</param>
        internal StationEntry (double station, LinearEntity2d linearEntity, bool holding)
            : base (new StationParameter (station), holding)
            { }

        /// <summary>
        /// This holding constructor is used to create a new <see cref="StationEntry"/> object and
        /// holds the <see cref="StationParameter"/> contained.
        /// </summary>
        /// <param name="parameter">The station parameter to be placed in this instance.</param>
        internal StationEntry (StationParameter parameter)
            : base (parameter, true)
            { }

        /// <summary>
        /// This holding constructor is used to create a new <see cref="StationEntry"/> object and
        /// holds the <see cref="StationParameter"/> contained.
        /// </summary>
        /// <param name="parameter">The station parameter to be placed in this instance.</param>
        /// <param name="holdParameter">True to hold the parameter in this instance. False otherwise.</param>
        internal StationEntry (StationParameter parameter, bool holdParameter)
            : base (parameter, holdParameter)
            { }

        /// <summary>
        /// This method is used to create a new instance of a StationEntry object
        /// with a held <see cref="StationParameter"/> instance.
        /// </summary>
        /// <param name="station">The station value to be held in the StationParameter instance.</param>
        /// <param name="linearEntity">The <see cref="LinearEntity2d"/> instance for
        /// which the station is being defined.</param>
        /// <returns>A new instance of a StationEntry object.</returns>
        public static StationEntry CreateForUI(double station,
            LinearEntity2d linearEntity)
            {
            // Casting to LinearEntity selects the two-argument constructor, which always passes
            // true, so the new StationParameter is held by the entry.
            return new StationEntry (station, (LinearEntity)linearEntity);
            }

        /// <summary>
        /// This property is used to retrieve the encapsulated <see cref="StationParameter"/> object.
        /// </summary>
        public StationParameter Parameter
            {
            // The "as" cast yields null, not an exception, when the referenced object is not a
            // StationParameter.
            get { return this.ReferencedObject as StationParameter; }
            }

        /// <summary>
        /// This property is used to access the value stored in the <see cref="StationParameter.Station"/> property.
        /// </summary>
        public override double Value
            {
            // Value reads and writes the referenced StationParameter rather than a field of this
            // entry, so every entry sharing that parameter sees the change.
            get { return (this.ReferencedObject as StationParameter).Station; }
            set { (this.ReferencedObject as StationParameter).Station = value; }
            }

        /// <summary>
        /// This property is used to obtain a copy of this object where the <see cref="StationParameter"/> object
        /// is shared with the source object.
        /// </summary>
        /// <returns>A copy of this object with the station property value shared.</returns>
        public override Entry ShallowCopy()
            {
            return this.Copy (true);
            }

        /// <summary>
        /// This property is used to obtain a a copy of this object where <b>no</b> objects are shared with the
        /// source object.
        /// </summary>
        /// <returns>A copy of this object with the station property value <b>not</b> shared.</returns>
        public override Bentley.RalmeNo.Model.Entry DeepCopy()
            {
            return this.Copy (false);
            }

        /// <summary>
        /// This method is used to assign values from an existing object to this object. The input
        /// <see cref="Entry"/> object must be compatible with this object to be assigned.
        /// </summary>
        /// <param name="assignFrom">The input <see cref="Entry"/> object from which the values come.</param>
        protected override void Assign(object assignFrom)
            {
            base.Assign(assignFrom);
            }

        /// <summary>
        /// preserveParameter true shares the parameter (ShallowCopy); false duplicates it
        /// (DeepCopy).
        /// </summary>
        private Entry Copy(bool preserveParameter)
            {
            // The deep copy gets a new StationParameter with the same station, so later edits to
            // either entry stay separate. Both branches carry over IsEntityHeld.
            if (preserveParameter == false)
                return new StationEntry (new StationParameter (this.Parameter.Station), this.IsEntityHeld);

            // The shallow copy shares this StationParameter instance, so setting Value on either
            // entry changes the station seen by both.
            return new StationEntry (this.Parameter, this.IsEntityHeld);
            }

        internal void SetParameter (StationParameter parameter)
            {
            // After this call, Parameter and Value refer to the given StationParameter.
            this.SetReferencedObject(parameter);
            }
        }
    }
