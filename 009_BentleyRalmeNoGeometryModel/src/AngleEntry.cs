using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UnitSystem;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Entry that holds angle value.
    /// </summary>
    public class AngleEntry : BaseDoubleEntry
        {
            #region Internal functions.

            /// <summary>
            /// Function to register the AngleEntity ECClass to the Model schema.
            /// </summary>
            /// <param name="schema">Schema to register the class to.</param>
            internal static void Register(IECSchema schema)
            {
                // Registers the class with the schema. The factory lambda lets the schema build
                // instances through the protected default constructor. The returned relationship
                // object is not used afterwards.
                var angleParameterRelationship = ModelRelationshipInfoInstance.AddClass<AngleEntry>(schema, (() => new AngleEntry()));
            }

            /// <summary>
            /// Default constructor.
            /// Required for ECInstanceList.
            /// </summary>
            protected AngleEntry() { }

            /// <summary>
            /// Function used by reflection to create new instances of this class.
            /// </summary>
            /// <returns>New AngleEntry instance.</returns>
            internal static AngleEntry Create()
            {
                return new AngleEntry();
            }

            #endregion

            #region Constructors

            /// <summary>
            /// Non default constructor that takes a double as input.
            /// For use by UI clients only.
            /// In all other cases use the constructors that takes the parameter.
            /// </summary>
            /// <param name="angleValue">Angle Value.</param>
            public AngleEntry(double angleValue) : base(new AngleParameter(angleValue), true)
            {
            }

            /// <summary>
            /// Non Default Constructor.
            /// </summary>
            internal AngleEntry(AngleParameter AngleParameter) : base(AngleParameter, true)
            {
            }

            /// <summary>
            /// Non Default Constructor.
            /// </summary>
            internal AngleEntry(AngleParameter AngleParameter, bool holdParameter) : base(AngleParameter, holdParameter)
            {
            }

            /// <summary>
            /// Create an AngleEntry for UI clients.
            /// </summary>
            public static AngleEntry CreateForUI(double initialValue)
            {
                return new AngleEntry(initialValue);
            }

            #endregion

            #region Properties

            /// <summary>
            /// Angle Parameter associated with the AngleEntry
            /// </summary>
            public AngleParameter Parameter
            {
                get
                {
                    return ReferencedObject as AngleParameter;
                }
            }

            /// <summary>
            /// Handling of the Angle Value.
            /// Data is held as Angle Entity property.
            /// </summary>
            public override double Value
            {
                get
                {
                    // Requires the referenced object to be an AngleParameter. An entry made with
                    // the default constructor and never given a parameter has none, and this
                    // access throws.
                    return (ReferencedObject as AngleParameter).Angle;
                }
                set
                {
                    (ReferencedObject as AngleParameter).Angle = value;
                }
            }  
            #endregion

            #region public functions

            /// <summary>
            /// Assign the values of the given entry to the current one.
            /// </summary>
            public void AssignFrom(AngleEntry fromEntry)
            {
                // Delegates to the base Assign, which decides what is taken from the source entry.
                Assign(fromEntry);
            }

            /// <summary>
            /// Shallow copy.
            /// </summary>
            public override Entry ShallowCopy()
            {
                return Copy(true);
            }

            /// <summary>
            /// Deep copy.
            /// </summary>
            public override Entry DeepCopy()
            {
                return Copy(false);
            }

            /// <summary>
            /// A shallow copy shares this entry's parameter and keeps its held flag, so setting
            /// Value on either entry changes both. A deep copy creates a new AngleParameter with
            /// the same angle, held by the new entry, so the two values then change independently.
            /// </summary>
            Entry Copy(bool preserveParameter)
            {
                if (!preserveParameter)
                    return new AngleEntry(this.Parameter.Angle);

                return new AngleEntry(this.Parameter, this.IsEntityHeld);
            }

            #endregion

            #region Internal methods

            /// <summary>
            /// Internal.
            /// To be used only by Parameter management code within CIF.
            /// </summary>
            internal void SetParameter(AngleParameter parameter)
            {
                // Replaces the referenced parameter. Later reads and writes of Value go to the new
                // parameter. Other entries that share the old parameter keep it.
                SetReferencedObject(parameter);
            }

            #endregion
    }
}
