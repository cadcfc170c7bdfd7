using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// The DistanceAlongEntry class defines a signed distance in a 2D De-Normalized Parameter Database. Seed must exist before the time of use, therefore, there is 
    /// no implicit instantiation of a distance along entry.
    /// </summary>
    public partial class DistanceAlongEntry : SignedDistanceEntry
        {
        /// <summary>
        /// This method Registers the Object in the GeometryModel into the schema.
        /// </summary>
        /// <param name="schema">The schema.</param>
        internal static void Register(IECSchema schema)
            {
            // The factory builds an entry through the protected parameterless constructor, so no
            // parameter is set until a seed is assigned later.
            ModelRelationshipInfoInstance.AddClass<DistanceAlongEntry>(schema, () => new DistanceAlongEntry());
            }
        /// <summary>
        /// Constructor needed for ECmanager. Initializes a DistanceAlongEntry.
        /// </summary>
        protected DistanceAlongEntry()
            {
            }
        /// <summary>
        /// Build a distance along entry
        /// </summary>
        /// <returns>The new DistanceAlongEntry</returns>
        internal static DistanceAlongEntry Create()
            {
            // The returned entry has no referenced parameter; Parameter yields null until
            // SetParameter is called.
            return new DistanceAlongEntry();
            }

        /// <summary>
        /// Constructor to create a DistanceAlongEntry by value. The value is stored in a parameter.
        /// </summary>
        /// <param name="distanceAlong">The value being entered.</param>
        public DistanceAlongEntry(double distanceAlong) :
            base(new DistanceAlongParameter(distanceAlong), 0)
            {

            }

        /// <summary>
        /// Constructor to create a DistanceAlongEntry by value.
        /// </summary>
        /// <param name="distanceAlong">The value being entered.</param>
        /// <param name="holding">Whether the referenced parameter should be held during the lifetime of this entry.</param>
        internal DistanceAlongEntry(double distanceAlong, bool holding) :
            this(new DistanceAlongParameter(distanceAlong), holding)
            {
            }

        /// <summary>
        /// Forwards to the parameter overload so the holding flag and format both reach the base
        /// constructor.
        /// </summary>
        internal DistanceAlongEntry(double distanceAlong, bool holding, int format) : this(new DistanceAlongParameter(distanceAlong), holding, format)
            {
            }

        /// <summary>
        /// Uses the two-argument base constructor, so the hold flag is left to the base default.
        /// </summary>
        internal DistanceAlongEntry(double distanceAlong, int format) : base(new DistanceAlongParameter(distanceAlong), format)
            {
            }

        /// <summary>
        /// Constructor to create a DistanceAlongEntry by a Distance Along Parameter.
        /// </summary>
        /// <param name="dist">The Distance Along Parameter</param>
        internal DistanceAlongEntry(DistanceAlongParameter dist) :
            base(dist, 0)
            {
            }

        /// <summary>
        /// Constructor to create a DistanceAlongEntry by a Distance Along Parameter. This overload allows for specification of whether to hold the referenced parameter.
        /// </summary>
        /// <param name="dist">The Distance Along Parameter</param>
        /// <param name="holdParameter">Whether or not to hold the entity</param>
        internal DistanceAlongEntry(DistanceAlongParameter dist, bool holdParameter) :
            base(dist, 0, holdParameter)
            {
            }

        /// <summary>
        /// The base constructor takes format before the hold flag, the reverse of this
        /// constructor's argument order.
        /// </summary>
        internal DistanceAlongEntry(DistanceAlongParameter parameter, bool holdParameter, int format ) : base(parameter, format, holdParameter)
            {
            }

        /// <summary>
        /// Creates a new entry intended to facilitate interfacing with the UI. 
        /// This entry will be created relatively unconstrained, in the assumption that
        /// the caller will immediately replace its parameter.
        /// </summary>
        /// <param name="distanceAlong">The distance along.</param>
        /// <returns>A new DistanceAlongEntry</returns>
        /// <remarks>
        /// Callers are expected to replace the parameter after constructing the entry. 
        /// Using the default parameter may result in invalid operations.
        /// </remarks>
        public static DistanceAlongEntry CreateForUI(double distanceAlong)
            {
            // Wraps the value in a fresh DistanceAlongParameter with format 0; callers replace
            // that parameter afterwards.
            return new DistanceAlongEntry(distanceAlong);
            }

        /// <summary>
        /// Creates a new entry intended to facilitate interfacing with the UI. 
        /// This entry will be created relatively unconstrained, in the assumption that
        /// the caller will immediately replace its parameter.
        /// </summary>
        /// <param name="distanceAlong">The distance along.</param>
        /// <param name="format">The format.</param>
        /// <returns>A new DistanceAlongEntry</returns>
        /// <remarks>
        /// Callers are expected to replace the parameter after constructing the entry. 
        /// Using the default parameter may result in invalid operations.
        /// </remarks>
        public static DistanceAlongEntry CreateForUI(double distanceAlong, int format)
            {
            return new DistanceAlongEntry(distanceAlong, format);
            }


        /// <summary>
        /// Function to create a copy of the entry on a rule basis. The holding argument specifies whether the referenced object should be held in the resulting copy (instead of its parameter).
        /// </summary>
        /// <param name="preserveParameter">Whether or not the parameter should be held over the objects copied.</param>
        /// <returns>A copied entry</returns>
        protected override Entry Copy(bool preserveParameter)
            {
            // With preserveParameter the copy shares the same parameter object and keeps the held
            // state; otherwise it gets a new parameter holding only the distance value, unheld.
            DistanceAlongEntry copy = preserveParameter ? new DistanceAlongEntry(Parameter, IsEntityHeld) : new DistanceAlongEntry(Parameter.Distance);

            // Both constructors used above start with format 0, so the source format must be
            // copied explicitly or it would be lost.
            copy.Format = Format;
            return copy;
            }

        /// <summary>
        /// Overloading to get the paramaterized distance along entry
        /// </summary>
        public DistanceAlongParameter Parameter
            {
            get
                {
                // The "as" cast yields null when the referenced object is unset or of another
                // type, so callers of Parameter must handle null.
                return ReferencedObject as DistanceAlongParameter;
                }
            }


        /// <summary>
        /// Overloading to seed and set the distance along entry
        /// </summary>
        /// <param name="parameter"></param>
        internal void SetParameter(DistanceAlongParameter parameter)
            {
            // Replaces the referenced object, so this entry follows the given parameter from now
            // on.
            SetReferencedObject(parameter);
            }
        }
    }
