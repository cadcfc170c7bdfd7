using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
    {
/// <summary>
/// Represents an double entry for UI purposes on <see cref="LinearExcerpt"/>s and <see cref="LinearPlacement"/>s, and while it has no UI has an output entry for <see cref="CrossSectionExcerpt"/>s
/// (on the <see cref="CrossSectionExcerpt.HeightDifference"/> at the position.
/// </summary>
    public class SignedDistanceEntry : DistanceEntry
        {
        internal static void Register(IECSchema schema)
            {
            // The schema creates instances through this factory, which reaches the protected
            // parameterless constructor.
            ModelRelationshipInfoInstance.AddClass<SignedDistanceEntry>(schema, () => new SignedDistanceEntry());
            }

        #region Constructors

        /// <summary>
        /// Standard constructor. Only for modules internal use: SignedDistanceEntry with type SignedStation und Direction station must not be created by library client.
        /// </summary>
        protected SignedDistanceEntry()
            {
            }

        /// <summary>
        /// Intern constructor. Must be kept. Creation of a SignedDistanceEntry for the needs of <see cref="RalmeNo.Objects.ClassLibrary.CreateLinearExcerpt(RalmeNo.Model.Entity, RalmeNo.Model.Entity, SignedDistance, SquareDistance)"/>
        /// </summary>
        internal static SignedDistanceEntry Create()
            {
            // No parameter is passed here. Value relies on the referenced object being a
            // SignedDistanceParameter, which SetParameter can supply.
            return new SignedDistanceEntry();
            }

        /// <summary>
        /// Internal Constructor
        /// referencedEntity must be a <see cref="SignedDistanceParameter"/>
        /// </summary>
        protected SignedDistanceEntry(Entity referencedEntity, int format)
            : base(referencedEntity, format)
            {
            }

        /// <summary>
        /// Internal Constructor,
        /// referencedEntity must be a <see cref="SignedDistanceParameter"/>
        /// </summary>
        protected SignedDistanceEntry(Entity referencedEntity, int format, bool holdParameter)
            : base(referencedEntity, format, holdParameter)
            {
            }

        /// <summary>
        /// Standard Constructor.   If other (client) entities hold a parameter, they add an extra <see cref="RuleManagment.DynamicDependency"/> on the same odel element to their walkers,
        /// and therefore they are notified when for example the user modifies the value interactively.
        /// Format is default.
        /// </summary>
        /// <param name="distance">a signed distance</param>
        public SignedDistanceEntry(double distance)
            : base(new SignedDistanceParameter(distance), 0)
            {
            }

        /// <summary>
        /// Standard Constructor. If other (client) entities hold a parameter, they add an extra <see cref="RuleManagment.DynamicDependency"/> on the same odel element to their walkers,
        /// and therefore they are notified when for example the user modifies the value interactively.
        /// </summary>
        /// <param name="distance">A signed distance.</param>
        /// <param name="format">The output format.</param>
        public SignedDistanceEntry(double distance, int format)
            : base(new SignedDistanceParameter(distance), format)
            {
            }

        /// <summary>
        /// Internal Constructor
        /// </summary>
        internal SignedDistanceEntry(SignedDistanceParameter parameter)
            : base(parameter, 0)
            {
            }

        /// <summary>
        /// Internal Constructor
        /// </summary>
        internal SignedDistanceEntry(SignedDistanceParameter parameter, bool holdParameter)
            : base(parameter, 0, holdParameter)
            {
            }

        /// <summary>
        /// Creates a new <see cref="SignedDistanceEntry"/> for use in the UI.
        /// <note>No Dynamics will come back, since there is no subscription are made by creating a new <see cref="SignedDistanceEntry"/> with this factory.
        /// For standard use toward making use of the positionrule model use the standard constructors.</note>
        /// </summary>
        /// <param name="initialValue">The initial value for the entry</param>
        public static SignedDistanceEntry CreateForUI(double initialValue)
            {
            // Same as the public constructor with format 0. The entry owns a fresh parameter.
            return new SignedDistanceEntry(initialValue);
            }

        #endregion

        #region Public API

        /// <summary>
        /// Returns the signed distance value contained in this entry
        /// </summary>
        public override double Value
            {
            get
                {
                // The `as` cast yields null if the referenced object is not a
                // SignedDistanceParameter, so both get and set then throw NullReferenceException.
                // This is why the constructors require that type.
                return (ReferencedObject as SignedDistanceParameter).Distance;
                }
            set
                {
                (ReferencedObject as SignedDistanceParameter).Distance = value;
                }
            }
        #endregion

        /// <summary>
        ///  This function is mainly for internal use for creation of entries with special constructors. we include the special case of assigning
        /// one <see cref="SignedDistanceEntry"/> to another (and in this case also copy its <see cref="DistanceEntry.Format"/>)
        /// in order to get better user experience.
        /// </summary>

        protected override void Assign(object assignFrom)
            {
            // Base handles the referenced parameter first. Format is set afterwards so a
            // SignedDistanceEntry source overrides whatever format base left. Any other source
            // leaves Format as base set it.
            base.Assign(assignFrom);
            SignedDistanceEntry sdEntry = assignFrom as SignedDistanceEntry;
            if (null != sdEntry)
                {
                //the SignedDistanceParameter was already processed by base.Assign
                Format = sdEntry.Format; 
                }
            }

        /// <inheritdoc/>
        public override Entry ShallowCopy()
            {
            // true keeps the same parameter instance.
            return Copy(true);
            }

        /// <inheritdoc/>
        public override Entry DeepCopy()
            {
            // false builds a new parameter from the current distance.
            return Copy(false);
            }

        /// <summary>
        /// Returns the underlying <see cref="SignedDistanceParameter"/>.
        /// </summary>
        public SignedDistanceParameter Parameter
            {
            get
                {
                // Null if the referenced object is of another type; Copy dereferences this without
                // a check.
                return ReferencedObject as SignedDistanceParameter;
                }
            }

        /// <summary>
        /// This function is mainly for internal use for creation of copies of objects
        /// </summary>
        /// <param name="preserveParameter">if <c>true</c>, any referenced <see cref="SignedDistanceParameter"/> remain intact - otherwise a
        ///  deep copy of it is created.
        /// </param>
        protected virtual Entry Copy(bool preserveParameter)
            {
            if (!preserveParameter)
                {
                // A deep copy gets a new parameter holding only the current distance, so later
                // edits to either entry do not reach the other. The copy takes the default format
                // 0, not this entry's Format.
                return new SignedDistanceEntry(this.Parameter.Distance);
                }
            else
                {
                // A shallow copy shares this parameter instance, so a value set through either
                // entry is seen by both. The holding flag is carried over, but the format is the
                // default 0.
                return new SignedDistanceEntry(this.Parameter, IsEntityHeld);
                }
            }

        internal void SetParameter(SignedDistanceParameter parameter)
            {
            SetReferencedObject(parameter);
            }
        }
    }
