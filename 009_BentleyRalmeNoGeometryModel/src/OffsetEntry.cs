using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// The OffsetEntry class defines a signed distance in a 2D De-Normalized Parameter Database. Seed must exist before the time of use, therefore, there is 
    /// no implicit instantiation of a offset.
    /// </summary>
    public class OffsetEntry : SignedDistanceEntry
        {
        /// <summary>
        /// This method Registers the Object in the GeometryModel into the schema.
        /// </summary>
        /// <param name="schema">The schema.</param>
        internal static void Register(IECSchema schema)
            {
            // The factory builds an entry through the protected parameterless constructor, so no
            // parameter is set until a seed is assigned later.
            ModelRelationshipInfoInstance.AddClass<OffsetEntry>(schema, () => new OffsetEntry());
            }
        /// <summary>
        /// Constructor needed for ECmanager. Initializes a OffsetEntry.
        /// </summary>
        protected OffsetEntry()
            {
            }
        /// <summary>
        /// Build an offset entry
        /// </summary>
        /// <returns>The new OffsetEntry</returns>
        internal static OffsetEntry Create()
            {
            // The returned entry has no referenced parameter; Parameter, Side and AbsoluteOffset
            // are not usable until SetParameter or RenewParameter is called.
            return new OffsetEntry();
            }
        /// <summary>
        /// Constructor to create a OffsetEntry by value. The value is stored in a parameter.
        /// </summary>
        /// <param name="offset">The value being entered.</param>
        internal OffsetEntry(double offset) :
            base(new OffsetParameter(offset), 0)
            {

            }

        /// <summary>
        /// The base constructor receives the format and uses its default for holding.
        /// </summary>
        internal OffsetEntry(double offset, int format) :
            base(new OffsetParameter(offset), format)
            {
            }

        /// <summary>
        /// Constructor to create a OffsetEntry by a OffsetParameter.
        /// </summary>
        /// <param name="offset">The parameter</param>
        internal OffsetEntry(OffsetParameter offset) :
            base(offset, 0)
            {
            }

        /// <summary>
        /// Constructor to create a OffsetEntry by a OffsetParameter. This overload allows for specification of whether to hold the referenced parameter.
        /// </summary>
        /// <param name="dist">The OffsetParameter</param>
        /// <param name="holdParameter">Whether or not to hold the entity</param>
        internal OffsetEntry(OffsetParameter dist, bool holdParameter) :
            base(dist, 0, holdParameter)
            {
            }

        /// <summary>
        /// Creates a new entry intended to facilitate interfacing with the UI. 
        /// This entry will be created relatively unconstrained, in the assumption that
        /// the caller will immediately replace its parameter.
        /// </summary>
        /// <param name="initialValue">The initial value the entry shall contain.</param>
        /// <returns>A new OffsetEntry</returns>
        /// <remarks>
        /// Callers are expected to replace the parameter after constructing the entry. 
        /// Using the default parameter may result in invalid operations.
        /// </remarks>
        public static OffsetEntry CreateForUI(double initialValue)
            {
            // Format is 0 here; there is no overload that takes a format.
            return new OffsetEntry(initialValue);
            }

        /// <summary>
        /// Function to create a copy of the entry on a rule basis. The holding argument specifies whether the referenced object should be held in the resulting copy (instead of its parameter).
        /// </summary>
        /// <param name="preserveParameter">Whether or not the parameter should be held over the objects copied.</param>
        /// <returns>A copied entry</returns>
        protected override Entry Copy(bool preserveParameter)
            {
            // Unlike DistanceAlongEntry.Copy, neither branch copies Format, so the copy carries
            // the format of the constructor it is built with.
            if (!preserveParameter)
                {
                // A fresh OffsetParameter built only from Distance, so the copy no longer shares
                // the original parameter.
                return new OffsetEntry(Parameter.Distance);
                }

            // Shares the same parameter object and keeps its held state.
            return new OffsetEntry(Parameter, IsEntityHeld);
            }

        /// <summary>
        /// Overloading to get the Parameter
        /// </summary>
        public OffsetParameter Parameter
            {
            get
                {
                return ReferencedObject as OffsetParameter;
                }
            }


        /// <summary>
        /// Renews the parameter with a new value.
        /// </summary>
        /// <param name="value">The new values</param>
        internal void RenewParameter(double value)
            {
            // Always swaps in a new parameter object instead of changing the existing one, so
            // other holders of the old parameter keep the old value.
            SetReferencedObject(new OffsetParameter(value));
            }
        /// <summary>
        /// Gets or sets the side.
        /// </summary>
        public Side Side
            {
            get
                {
                // Throws NullReferenceException when no OffsetParameter is referenced.
                return (ReferencedObject as OffsetParameter).Side;
                }

            // Writes to the shared parameter, so every entry referencing it sees the new side.
            set
                {
                (ReferencedObject as OffsetParameter).Side = value;
                }
            }

        /// <summary>
        /// Gets or sets the absolute offset.
        /// </summary>
        /// <value>
        /// The absolute offset.
        /// </value>
        public double AbsoluteOffset
            {
            get
                {
                // Throws NullReferenceException when no OffsetParameter is referenced.
                return (ReferencedObject as OffsetParameter).AbsoluteOffset;
                }
            // Writes to the shared parameter, so every entry referencing it sees the new value.
            set
                {
                (ReferencedObject as OffsetParameter).AbsoluteOffset = value;
                }
            }


        /// <summary>
        /// Overloading to seed and set the offset which consists of a value and side
        /// </summary>
        /// <param name="parameter"></param>
        internal void SetParameter(OffsetParameter parameter)
            {
            // Replaces the referenced object, so this entry follows the given parameter from now
            // on.
            SetReferencedObject(parameter);
            }
        }
    }
