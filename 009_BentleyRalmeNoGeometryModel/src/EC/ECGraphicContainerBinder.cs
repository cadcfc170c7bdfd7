/*
 * Defines the abstract GraphicContainer EC class through the ECClassBinder base. It adds a
 * delegate-backed boolean Is3d property and maps one relationship to the container's
 * geometric-space holder. DoCreateClass creates the abstract class with a private sealed subclass
 * as the instance factory. SetupClass then attaches the property and the holder delegates to the
 * resulting lightweight class. The getter and setter delegates receive the PropertyIndex value
 * stored on the property as propertyData, and they act only when it is Is3d.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Class that serves as a binder for the GraphicContainer ECClass.
    /// </summary>
	public class ECGraphicContainerBinder : ECClassBinder<ECGraphicContainerBinder>
	{
        /// <summary>
        /// The name of the ECClass for GraphicContainer
        /// </summary>
        private const string CLASS_GraphicContainer = "GraphicContainer";
        
        /// <summary>
        /// SetupClass registers the Is3d property under this exact string.
        /// </summary>
        public const string PROP_GraphicObject_Is3d = "Is3d";
        #region ECClassBinder Overrides

        /// <summary>
        /// Gets the name of the ECClass being implemented
        /// </summary>
        protected override string ClassName
        {
            get { return ECGraphicContainerBinder.CLASS_GraphicContainer; }
        }

        /// <summary>
        /// Creates the ECClass CLASS_GraphicContainer.
        /// </summary>
        protected override void DoCreateClass()
        {
            // GraphicContainer is created abstract, so the factory hands out UnknownSubstitute,
            // the private concrete subclass below, whenever an instance must be made.
            base.CreateAbstractClass<GraphicContainer, UnknownSubstitute>(ECClassBinder<ECEntityBinder>.Class, new System.Func<UnknownSubstitute>(UnknownSubstitute.Create));
        }

        /// <summary>
        /// Implements the extensions on the class CLASS_GraphicContainer. 
        /// Sets the lightweight detailing on the InstanceClass, implementing the 
        /// sets and gets for the GraphicObject Lightweight PROP_GraphicObject_Is3d 
        /// </summary>
        /// <param name="lwClass">The class being extended</param>
        protected override void SetupClass(ModelLightweightClass lwClass)
        {
            LightweightBooleanType.ValueDelegate fetchIs3dfromrDelegate = new LightweightBooleanType.ValueDelegate(GetBooleanDelegate);
            LightweightBooleanType.SetDelegate setIs3dDelegate = new LightweightBooleanType.SetDelegate(SetBooleanDelegate);
            LightweightBooleanType Is3dDelegate = new LightweightBooleanType(fetchIs3dfromrDelegate, setIs3dDelegate);
            // PropertyIndex.Is3d is stored as the property's data and comes back as propertyData
            // in both boolean delegates.
            LightweightProperty Is3dProp = new LightweightProperty(PROP_GraphicObject_Is3d, Is3dDelegate, PropertyIndex.Is3d);
            lwClass.Add(Is3dProp);            

            // Holder delegates let the relationship machinery read and replace the container's
            // GeometricSpaceHolder.
            lwClass.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            // Only the GeometricSpace__GeometricEntity relationship is mapped. For any other
            // relationship the method returns null.
            if (((IECNamed)relation.RelationshipClass).Name == "GeometricSpace__GeometricEntity")
            {
                return ((GraphicContainer)instance).GeometricSpaceHolder;
            }

            return holder;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Relationships with any other name are ignored and leave the instance unchanged.
            if (((IECNamed)relation.RelationshipClass).Name == "GeometricSpace__GeometricEntity")
            {
                ((GraphicContainer)instance).GeometricSpaceHolder = holder;
            }
        }

        private enum PropertyIndex
        {
            /// <summary>
            /// The enum starts at 1, and both boolean delegates compare propertyData against this
            /// value.
            /// </summary>
            Is3d        = 1,
        }

        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.Is3d)
                (instanceData as GraphicContainer).Is3d = value;
        }

        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Returns false for any other property index, otherwise the container's current Is3d
            // value.
            return (PropertyIndex)propertyData == PropertyIndex.Is3d && (instanceData as GraphicContainer).Is3d;
        }
        #endregion

        /// <summary>
        /// Concrete private subclass that the abstract class's factory creates. Its only override
        /// throws NotSupportedException when called.
        /// </summary>
        private sealed class UnknownSubstitute : GraphicContainer
        {
            internal UnknownSubstitute()
            {
            }

            internal static UnknownSubstitute Create()
            {
                return new UnknownSubstitute();
            }

            internal override void DoNotInheritFromGraphicContainerInAnOutsideAssembly()
            {
                throw new NotSupportedException();
            }
        }
    }
}
