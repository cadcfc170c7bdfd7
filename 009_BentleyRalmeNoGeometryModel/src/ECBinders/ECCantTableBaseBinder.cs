/*
 * Describes CantTableBase to the EC layer as an abstract class derived from the
 * named-embedded-entity class. Because the abstract type cannot be instantiated directly, a
 * private concrete subclass is supplied as its factory.
 */
using Bentley.RalmeNo.GeometryModel.Rail;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using System;

namespace Bentley.RalmeNo.GeometryModel.ECBinders
    {
    #region Rail

    public class ECCantTableBaseBinder : ECClassBinder<ECCantTableBaseBinder>
        {
        private const string CLASS_NamedEntityEmbedded = "CantTableBase";

        protected override string ClassName
            {
            get { return CLASS_NamedEntityEmbedded; }
            }

        protected override void DoCreateClass()
            {
            CreateAbstractClass<CantTableBase, UnknownSubstitute>(ECClassBinder<ECNamedEntityEmbeddedBinder>.Class, UnknownSubstitute.Create);
            }

        protected override void SetupClass(ModelLightweightClass lwClass)
        {

        }

        #region Internal classes

        /// <summary>
        /// This concrete subclass is the factory argument to CreateAbstractClass. It carries no
        /// cant data, and GetCantForRadius throws NotSupportedException for any radius.
        /// </summary>
        private sealed class UnknownSubstitute : CantTableBase
            {
            internal UnknownSubstitute() { } // only creatable through Create method below

            public override double GetCantForRadius(double radius)
                {
                throw new NotSupportedException();
                }

            internal static UnknownSubstitute Create()
                {
                return new UnknownSubstitute();
                }
            }

        #endregion
        }

    #endregion
    }
