using System.Collections;

using Bentley.RalmeNo.Objects;

using Bentley.GeometryNET;


namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Class to manage the ECLinearAssociatedSpaceBinder process.
	/// </summary>
	public class ECLinearAssociatedSpaceBinder
	{
		#region Framework

        /// <summary>
        /// Internal data
        /// </summary>
        private enum PropertyIndex
        {
            HasNoModel = 1,
            IsNonIndexed = 2,
        }

        /// <summary>
        /// Name of the EC class.
        /// </summary>
        private const string m_name = "LinearAssociatedSpace";

        /// <summary>
        /// PROP_LinearAssociatedSpace_HasModel
        /// </summary>
        private const string PROP_LinearAssociatedSpace_HasModel = "HasModel";

        /// <summary>
        /// PROP_LinearAssociatedSpace_IsNonIndexed
        /// </summary>
        private const string PROP_LinearAssociatedSpace_IsNonIndexed = "IsNonIndexed";

        /// <summary>
        /// The EC class.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the class.
        /// </summary>
        /// <value>The class.</value>
        public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
                    // Created once and cached in m_class. It is abstract, so no factory is passed,
                    // and it derives from the two-D space class. Other binders that take this
                    // Class as a base depend on this cache.
                    m_class = ModelLightweightClass.CreateAbstract<LinearAssociatedSpace>(m_name, ECTwoDSpaceBinder.Class);

                    // A single boolean type serves both properties. The PropertyIndex passed with
                    // each property tells the shared delegates which field to read or write.
                    var getDelegate = new Bentley.ECObjects.Lightweight.LightweightBooleanType.ValueDelegate(GetBooleanDelegate);
                    var setDelegate = new Bentley.ECObjects.Lightweight.LightweightBooleanType.SetDelegate(SetBooleanDelegate);
                    var boolType = new Bentley.ECObjects.Lightweight.LightweightBooleanType(getDelegate, setDelegate);

					// Single-valued links, the defining plan entity and the parent space, go
					// through object holders. The many-valued attached-space link goes through an
					// object list.
					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);

                    // The schema name "HasModel" is backed by the HasNoModel field through
                    // PropertyIndex.HasNoModel. HasRealModel relies on this pairing.
                    m_class.Add(new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinearAssociatedSpace_HasModel, boolType, PropertyIndex.HasNoModel));
                    m_class.Add(new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinearAssociatedSpace_IsNonIndexed, boolType, PropertyIndex.IsNonIndexed));
                }
                return m_class;
			}
		}	//	Class

        /// <summary>
        /// static object holder
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        /// <returns>ObjectHolder</returns>
        private static IObjectHolder GetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;

            // Dispatch is by relationship class name, so these strings must match the schema names
            // exactly. Any other relationship yields null.
            switch (relation.RelationshipClass.Name)
            {
                case "LinearAssociatedSpace__LinearEntity2dInPlan_IsDefinedBy":
                    {
                        var linearAssociatedSpace = instance as LinearAssociatedSpace;
                        objectHolder = linearAssociatedSpace.LinearEntityHolder;
                        break;
                    }
                case "AttachedLinearAssociatedSpace__LinearAssociatedSpace":
                    {
                        var linearAssociatedSpace = instance as LinearAssociatedSpace;
                        objectHolder = linearAssociatedSpace.ParentSpaceHolder;
                        break;
                    }
            }

            return objectHolder;
        }	//	GetObjectHolder

        private static void SetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder holder)
        {
            // Any relationship name not listed here is ignored, and nothing is stored.
            switch (relation.RelationshipClass.Name)
            {
                case "LinearAssociatedSpace__LinearEntity2dInPlan_IsDefinedBy":
                    {
                        var linearAssociatedSpace = instance as LinearAssociatedSpace;
                        linearAssociatedSpace.LinearEntityHolder = holder;
                        break;
                    }
                case "AttachedLinearAssociatedSpace__LinearAssociatedSpace":
                    {
                        var linearAssociatedSpace = instance as LinearAssociatedSpace;
                        linearAssociatedSpace.ParentSpaceHolder = holder;
                        break;
                    }
            }
        }	//	SetObjectHolder


        /// <summary>
        /// Gets the object list.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        /// <returns>The object list.</returns>
        private static IList GetObjectList(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
        {
            IList result = null;

            LinearAssociatedSpace linearAssociatedSpace = instance as LinearAssociatedSpace;
            if (linearAssociatedSpace != null)
            {
                // Only the forward direction of the attachment relationship maps to the
                // attached-space list. The backward direction and every other relationship return
                // null.
                if (relation.RelationshipClass.Name == "AttachedLinearAssociatedSpace__LinearAssociatedSpace" &&
                    relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                {
                    result = linearAssociatedSpace.AttachedSpaceList;
                }
            }

            return result;
        }	//	GetObjectList


        /// <summary>
        /// Sets the object to be used with the working class
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        /// <param name="list">The list.</param>
        private static void SetObjectList(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IList list)
        {
            LinearAssociatedSpace linearAssociatedSpace = instance as LinearAssociatedSpace;
            if (linearAssociatedSpace != null)
                if (relation.RelationshipClass.Name == "AttachedLinearAssociatedSpace__LinearAssociatedSpace" && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                    linearAssociatedSpace.AttachedSpaceList = list;
        }	//	SetObjectList

        #endregion Framework

        #region Support for ECShema class

        /// <summary>
        /// Determines whether the specified instance has real model.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <returns><c>true</c> if the specified instance has real model; otherwise, <c>false</c>.</returns>
        public static bool HasRealModel(Bentley.ECObjects.Instance.IECInstance instance)
        {
            // The value read is HasNoModel, so it is negated: a stored false gives true. The
            // property must be present, because its NativeValue is read without a null check.
            return !(bool)instance[PROP_LinearAssociatedSpace_HasModel].NativeValue;
        }

        /// <summary>
        /// Determines whether [is non indexed].
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <returns>
        ///   <c>true</c> if [is non indexed] [the specified instance]; otherwise, <c>false</c>.
        /// </returns>
        public static bool IsNonIndexed(Bentley.ECObjects.Instance.IECInstance instance)
        {
            // Unlike HasRealModel, a missing property value is treated as false.
            var val = instance[PROP_LinearAssociatedSpace_IsNonIndexed];
            return (val != null) && (bool)val.NativeValue;
        }

        #endregion	//	Support for ECShema class

        #region Support for domains classes

        /// <summary>
        /// Sets the boolean delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">The array index.</param>
        /// <param name="propVal">The property value.</param>
        /// <param name="value">if set to <c>true</c> [value].</param>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, bool value)
        {
            var instance = instanceData as LinearAssociatedSpace;
            // propertyData is the PropertyIndex given when the property was registered. Unknown
            // indexes are ignored.
            switch ((int)propertyData)
            {
                case (int)PropertyIndex.HasNoModel:
                    instance.HasNoModel = value;
                    break;
                case (int)PropertyIndex.IsNonIndexed:
                    instance.IsNonIndexed = value;
                    break;
            }
        }	//	SetBooleanDelegate

        /// <summary>
        /// Gets the boolean delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">The array index.</param>
        /// <param name="propVal">The property value.</param>
        /// <returns></returns>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            var instance = instanceData as LinearAssociatedSpace;
            switch ((int)propertyData)
            {
                case (int)PropertyIndex.HasNoModel: return instance.HasNoModel;
                case (int)PropertyIndex.IsNonIndexed: return instance.IsNonIndexed;
            }
            // This default covers indexes that match no property case.
            return false;
        }	//	GetBooleanDelegate

        #endregion	//	Support for domains classes
    }	//	ECLinearAssociatedSpaceBinder
}
