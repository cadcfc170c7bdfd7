using System;
using System.Collections;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.XML;
using Bentley.ECObjects.Units;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds StationingEntity to the "StationingEntity" schema class: one Int32 property for the
    /// stationing method, two single-object links, and a list of station equations.
    /// </summary>
    class ECStationingEntityBinder
    {
        #region Declarations
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Class name
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private const string CLASS_StationingEntity = "StationingEntity";
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Class property names
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private const string PROP_StationingEntity_Method = "StationingMethod";

        private static ModelLightweightClass m_class;        

        #endregion

        #region Public members


        /// <summary>
        /// Gets the ECClass for stationing entity definition
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // See if we have created the class object already
                if (null == m_class)
                {
                    // Built once, on first access, and cached; the base is the shared entity
                    // class, so its properties are inherited.
                    m_class = ModelLightweightClass.Create(CLASS_StationingEntity, ECClassBinder<ECEntityBinder>.Class, StationingEntity.Create);

                    // StationingMethod is exposed as its enum's integer value.
                    var lcInt32 = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                    m_class.Add(new LightweightProperty(PROP_StationingEntity_Method, lcInt32, null));

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }
                return m_class;
            }
        }

        #endregion

        #region ECEntityDBInfoBinder Methods
        /// <summary>
        /// Gets the integer delegate to the base class.
        /// </summary>
        /// <param name="instanceData">The instance native data.</param>
        /// <param name="propertyData">The property native data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">The property value.</param>
        private static int GetInt32Delegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // The "as" cast yields null for a wrong type, so the dereference then throws a
            // NullReferenceException rather than an InvalidCastException.
            if (propVal.Property.Name == PROP_StationingEntity_Method)
                return (int)(instanceData as StationingEntity).StationingMethod;

            return 0;
        }

        /// <summary>
        /// To the set instance integer value delegate.
        /// </summary>
        /// <param name="instanceData">The instance native data.</param>
        /// <param name="propertyData">The property native data.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        /// <param name="propVal">To the set property value.</param>
        /// <param name="value">To the set value.</param>
        private static void SetInt32Delegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            if (propVal.Property.Name == PROP_StationingEntity_Method)
                (instanceData as StationingEntity).StationingMethod = (StationingEntity.StationingMethodEnum)value;
        }
        /// <summary>
        /// The get Object Holder delegate.
        /// </summary>
        /// <param name="instance">The instance on which the relationship is based.</param>
        /// <param name="relation">The way to get the relationship.</param>
        /// <returns>The holder associated with the relationship.</returns>
        private static Objects.IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
        {
            Objects.IObjectHolder holder = null;
            // Both links are returned whatever the direction; any other relationship gives null.
            switch (relation.RelationshipClass.Name)
            {
            case "LinearEntity2dInPlan__StationingEntity":
                return ((StationingEntity)instance).LinearEntityHolder;

            case "StationingEntity__StationingEntityToLinearEntity2dInPlanRule":
                return ((StationingEntity)instance).StationingEntityRuleHolder;
            }
            return holder;
        }

        /// <summary>
        /// Set Object Holder delegate.
        /// </summary>
        /// <param name="instance">The instance on which the relationship is based.</param>
        /// <param name="relation">The relationship with its direction.</param>
        /// <param name="holder">The holder to set.</param>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, Objects.IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
            case "LinearEntity2dInPlan__StationingEntity":
                ((StationingEntity)instance).LinearEntityHolder = holder;
                break;

            case "StationingEntity__StationingEntityToLinearEntity2dInPlanRule":
                ((StationingEntity)instance).StationingEntityRuleHolder = holder;
                break;
            }
        }

        /// <summary>
        /// The get object list delegate for the station equations of the stationing entity.
        /// </summary>
        /// <param name="instance">The instance on which the relationship is based.</param>
        /// <param name="relation">The directed relationship providing contextual information.</param>
        /// <returns>The object list associated to this instance.</returns>
        private static IList GetObjectList(Object instance, DirectedRelationship relation)
        {
            IList holder = null;
            // Equations are exposed as a live list, and only when walked forward from the
            // stationing entity to its equations.
            if (relation.RelationshipClass.Name == "StationingEntity__StationEquation" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                return ((StationingEntity)instance).StationEquationList;
            return holder;
        }

        /// <summary>
        /// The set object list delegate for the station equations of the stationing entity.
        /// </summary>
        /// <param name="instance">The instance on which the relationship is based.</param>
        /// <param name="relation">The way to get the relationship.</param>
        /// <param name="list">The object list associated to this instance.</param>
        private static void SetObjectList(Object instance, DirectedRelationship relation, IList list)
        {
            // Replacing the list swaps the whole collection; a list for any other relationship or
            // direction is ignored.
            if (relation.RelationshipClass.Name == "StationingEntity__StationEquation" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                ((StationingEntity)instance).StationEquationList = list;
                return;
            }
        }
        #endregion
    } // class ECStationingEntityBinder
}
