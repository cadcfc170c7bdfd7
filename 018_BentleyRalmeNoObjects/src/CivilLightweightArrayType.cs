/*
 * Defines a lightweight EC array type whose CreateValue builds a LightweightArrayValue only after
 * checking that the property is non-null, lightweight and declared with this very type object, and
 * that the container is lightweight. The constructors pass the element type and the count,
 * fixed-size, remove-at and clear delegates straight to the base type; the two-argument form
 * leaves the last three delegates null.
 */
using System;

using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using static Bentley.ECObjects.ECObjectsException;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// This class allows for control of certain aspects of the arrays and allows for the changing of the ToString method.
    /// </summary>
    public class CivilLightweightArrayType : LightweightArrayType
        {
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
            {
            if (property == null)
                {
                throw new ArgumentError("CantBeNullExceptionMessage", "property");
                }
            // This is a reference comparison, so a property whose type is a different array type
            // instance fails here even if it has the same element type.
            if ( this != property.Type)
                {
                throw new ArgumentError("ArgumentWrongTypeExceptionMessage", "property.Type", "IECArrayType");
                }

            // A null container also fails this cast, so it is reported as a conversion error
            // rather than as a null argument.
            IECLightweightContainer lwContainer = container as IECLightweightContainer;
            if (null == lwContainer)
                {
                throw new CantConvert("Instance", "LightweightInstance");
                }

            LightweightProperty lwProperty = property as LightweightProperty;
            if (null == lwProperty)
                {
                throw new CantConvert("Property", "LightweightProperty");
                }

            // The new value keeps both the lightweight property and the lightweight container it
            // was given.
            return new LightweightArrayValue(lwProperty, lwContainer);
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="elementType"></param>
        /// <param name="countDelegate"></param>
        public CivilLightweightArrayType (IECLightweightType elementType, CountDelegate countDelegate) :
                this(elementType, countDelegate, null, null, null)
                {
                }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="elementType"></param>
        /// <param name="countDelegate"></param>
        /// <param name="isFixedSizeDelegate"></param>
        /// <param name="removeAtDelegate"></param>
        /// <param name="clearDelegate"></param>
        public CivilLightweightArrayType (IECLightweightType elementType, CountDelegate countDelegate, IsFixedSizeDelegate isFixedSizeDelegate, RemoveAtDelegate removeAtDelegate, ClearDelegate clearDelegate) :
                base(elementType, countDelegate, isFixedSizeDelegate, removeAtDelegate, clearDelegate) 
                {
                }
        }
    }
