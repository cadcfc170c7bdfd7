/*
 * Builds the lightweight EC class description for LinearEntity2dInPlan objects on first use. It
 * derives from the class description returned by ECClassBinder<ECLinearEntity2dBinder>.Class and
 * registers six static delegates that link EC relationship names to the object's related-object
 * storage. There are three getter/setter pairs: plain lists, lists that carry properties, and
 * single-object holders. Each delegate picks its target by comparing the relationship class name.
 * Getters return the matching member, or null for an unknown name. Setters store the supplied
 * container for a known name and do nothing otherwise.
 */
#pragma warning disable 0419



using Bentley.Logging;

using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	public class ECLinearEntity2dInPlanBinder
	{
		const string CLASS_LinearEntity2dInPlan = "LinearEntity2dInPlan";

		/// <summary>
		/// Cached class description; it stays null until Class is first read, and every later read
		/// returns this same instance.
		/// </summary>
		static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					// The base class description is read before this one is created, and
					// LinearEntity2dInPlan.Create is passed as the factory for new instances of
					// the class.
					m_class = ModelLightweightClass.Create<LinearEntity2dInPlan> (CLASS_LinearEntity2dInPlan, ECClassBinder<ECLinearEntity2dBinder>.Class, LinearEntity2dInPlan.Create);

					ECHelpers.SetClassCanBeNative (m_class);

					// The delegates are attached only inside the null check, so they are
					// registered once, when the class description is first built.
					m_class.SetObjectListDelegates (SetObjectList, GetObjectList);
					m_class.SetObjectListWithPropertiesDelegates (SetObjectListWithProperties, GetObjectListWithProperties);
					m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
				}

				return m_class;
			}
		}

		/******************************************************************************
		 * IMPORTING C_GenericLinearEntityGet_ObjectList_Definition.t
		 ******************************************************************************/

		static System.Collections.IList GetObjectList (object instance, DirectedRelationship relation)
		{
			System.Collections.IList list = null;
			// The method dispatches on the relationship class name, and an unknown name falls
			// through to the null return. Each case uses a direct cast, so an instance that is not
			// a LinearEntity2dInPlan throws InvalidCastException.
			switch (relation.RelationshipClass.Name)
			{
			// The DTM relationship yields a list only when it is traversed backward. In the
			// forward direction the break leaves the result null.
			case "DTMEntityByElementsRule__LinearEntity":	if (relation.RelatedDirection == RelatedInstanceDirection.Backward) return ((LinearEntity2dInPlan) instance).DTMPropertiesLink; break;
			case "SectionSpace__LinearEntity2dInPlan_IsDefinedBy":		return ((LinearEntity2dInPlan) instance).SectionSpaceList;
			case "SuperElevationSpace__LinearEntity2dInPlan_IsDefinedBy":	return ((LinearEntity2dInPlan) instance).SuperElevationSpaceList;
			case "LinearAssociatedSpace__LinearEntity2dInPlan_IsDefinedBy":	return ((LinearEntity2dInPlan) instance).AssociatedSpaceList;
			case "LinearEntity2dInPlan__TaggedLinearEntity3dByPlanProfileRule":	return ((LinearEntity2dInPlan) instance).TaggedLinearEntity3dRuleList;
			}
			return list;
		}

		/******************************************************************************
		 * IMPORTING C_GenericLinearEntitySet_ObjectList_Definition.t
		 ******************************************************************************/

		static void SetObjectList (object instance, DirectedRelationship relation, System.Collections.IList holder)
		{
			// For a matching name, the caller's list replaces the instance's current list. An
			// unmatched name changes nothing, and the relationship direction is not consulted
			// here.
			switch (relation.RelationshipClass.Name)
			{
			case "DTMEntityByElementsRule__LinearEntity":	((LinearEntity2dInPlan) instance).DTMPropertiesLink = holder; break;
			case "SectionSpace__LinearEntity2dInPlan_IsDefinedBy":		((LinearEntity2dInPlan) instance).SectionSpaceList = holder; break;
			case "SuperElevationSpace__LinearEntity2dInPlan_IsDefinedBy":	((LinearEntity2dInPlan) instance).SuperElevationSpaceList = holder; break;
			case "LinearAssociatedSpace__LinearEntity2dInPlan_IsDefinedBy":	((LinearEntity2dInPlan) instance).AssociatedSpaceList = holder; break;
			case "LinearEntity2dInPlan__TaggedLinearEntity3dByPlanProfileRule":	((LinearEntity2dInPlan) instance).TaggedLinearEntity3dRuleList = holder; break;
			}
		}

		/******************************************************************************
		 * IMPORTING C_GenericListWithPropertyGet_ObjectList_Definition.t
		 ******************************************************************************/

		static IListWithProperties GetObjectListWithProperties (object instance, DirectedRelationship relation)
		{
			IListWithProperties list = null;
			switch (relation.RelationshipClass.Name)
			{
			// Only one relationship maps to a list with properties. Because this uses an as cast,
			// an instance of another type leads to a NullReferenceException rather than an
			// InvalidCastException.
			case "LinearEntity2dInPlan__TaggedLinearEntity3d": return (instance as LinearEntity2dInPlan).TaggedLinearEntity3dList;
			}
			return list;
		}

		/******************************************************************************
		 * IMPORTING C_GenericListWithPropertySet_ObjectList_Definition.t
		 ******************************************************************************/

		static void SetObjectListWithProperties (object instance, DirectedRelationship relation, IListWithProperties list)
		{
			switch (relation.RelationshipClass.Name)
			{
			case "LinearEntity2dInPlan__TaggedLinearEntity3d": (instance as LinearEntity2dInPlan).TaggedLinearEntity3dList = list; break;
			}
		}

		/******************************************************************************
		 * IMPORTING C_GenericObjectGet_ObjectList_Definition.t
		 ******************************************************************************/

		static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
		{
			IObjectHolder holder = null;
			// Each holder wraps a single related object rather than a list. Four relationship
			// names are recognised, and any other name returns null.
			switch (relation.RelationshipClass.Name)
			{
			case "LinearEntity2dInPlan__StationingEntity":		return ((LinearEntity2dInPlan) instance).StationingEntityHolder;
			case "LinearEntity2dInPlan__LinearEntity3d_Active":		return ((LinearEntity2dInPlan) instance).ActiveLinearEntity3dHolder;
			case "LinearEntity2dInPlan__Active3dByPlanProfileRule":	return ((LinearEntity2dInPlan) instance).Active3dRuleHolder;
			case "KeyStationListNameSet__LinearEntity2dInPlan":		return ((LinearEntity2dInPlan) instance).KeyStationListNameSetHolder;
			}
			return holder;
		}

		/******************************************************************************
		 * IMPORTING C_GenericObjectSet_ObjectList_Definition.t
		 ******************************************************************************/

		static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			// These are the same four names that GetObjectHolder handles, in a different order.
			// The order has no effect because the case labels are distinct; an unmatched name
			// leaves every holder unchanged.
			switch (relation.RelationshipClass.Name)
			{
			case "LinearEntity2dInPlan__StationingEntity":		((LinearEntity2dInPlan) instance).StationingEntityHolder = holder; break;
			case "LinearEntity2dInPlan__Active3dByPlanProfileRule":	((LinearEntity2dInPlan) instance).Active3dRuleHolder = holder; break;
			case "LinearEntity2dInPlan__LinearEntity3d_Active":		((LinearEntity2dInPlan) instance).ActiveLinearEntity3dHolder = holder; break;
			case "KeyStationListNameSet__LinearEntity2dInPlan":		((LinearEntity2dInPlan) instance).KeyStationListNameSetHolder = holder; break;
			}
		}
	}
}
