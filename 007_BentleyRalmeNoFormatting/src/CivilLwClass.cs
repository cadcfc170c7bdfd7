using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Lightweight implementation of IECClass
    /// </summary>
    public class CivilLwClass : LightweightClass
    {
        /// <summary>
        /// Constructor for LightweightClass
        /// </summary>
        /// <param name="className">
        /// Class name. This will be unique according to the schema being used.
        /// </param>
        /// <param name="isStruct">If true, ECClass is of modifier type <see cref="ECClassModifier.Sealed"/>.</param>
        public CivilLwClass(string className, bool isStruct) : base(className, isStruct)
        {
        }

        /// <summary>
        /// Constructor for LightweightClass with base class
        /// </summary>
        /// <param name="className">
        /// Class name. This will be unique according to the schema being used.
        /// </param>
        /// <param name="baseClass">
        /// Base class that will be referenced by constructed ECClass.
        /// </param>
        /// <param name="isStruct">If true, ECClass is of modifier type <see cref="ECClassModifier.Sealed"/>.</param>
        public CivilLwClass(string className, IECClass baseClass, bool isStruct) : base(className, baseClass, isStruct)
        {
        }

        /// <summary>
        /// Creates an <see cref="IECInstance"/> that stores its property values locally, so the
        /// base <see cref="IECInstance.GetValue"/> and <see cref="IECInstance.SetValue"/> methods
        /// should work fine for this class.
        /// </summary>
        public override IECInstance CreateInstance()
        {
            // The override adds no behaviour of its own, so the stored-value behaviour described
            // above comes entirely from the LightweightClass implementation. Returning a different
            // instance type here would change how GetValue and SetValue behave for every instance
            // of this class, including instances of classes built with this one as their base.
            return base.CreateInstance();
        }

        /// <summary>
        /// Creates a value of conforming type for the given <paramref name="property"/>,
        /// or throws if the class doesn't hold properties of that type.
        /// </summary>
        /// <param name="property">Property whose default value is to be created. Must conform to this class's schema policy.</param>
        /// <param name="container">Value container in which the value of the property is to be held.</param>
        /// <returns>A new <see cref="IECPropertyValue"/> of appropriate type for the given <paramref name="property"/></returns>
        /// <exception cref="ECObjectsException">If the given <paramref name="property"/>'s type not supported</exception>
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            // use of the base (ECObjects) implementation of CreateValue is fine if you do not need to override behavior
            return base.CreateValue(property, container);
        }
    }
}
