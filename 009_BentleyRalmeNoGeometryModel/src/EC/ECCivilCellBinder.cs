/*
 * Lazily builds and caches the lightweight EC class "CivilCell", derived from the geometric
 * component class and flagged as graphic. The class has one boolean property, IsValid, whose reads
 * and writes both go through a shared boolean type. That type's static get and set delegates
 * switch on the property index. The "CivilCell__Boundary" relationship is routed to the cell's
 * BoundaryHolder, in both directions, through the object-holder delegates.
 */
using Bentley.RalmeNo.Geometry.EC;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement.EC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
	{
	public class ECCivilCellBinder
		{
		#region --- Schema info ---

		/// <summary>
		/// Each value is stored as the property data of its LightweightProperty and comes back as
		/// propertyData in the delegates below, so the switch cases must match these numbers.
		/// </summary>
		private enum PropertyIndex
			{
			IsValid= 0,
			}

		private static ModelLightweightClass m_class;
		private const string CLASS_CivilCell = "CivilCell";

		private const string PROP_CivilCell_IsValid = "CivilCell_IsValid";

		public static ModelLightweightClass Class
			{
			get
				{
				// Class has to be initialized on demand because it might reference other binder classes.
				if(null == m_class)
					{
					// One boolean type serves every boolean property. A new one needs an enum
					// value, a switch case in each delegate and an Add call reusing boolType.
					LightweightBooleanType.ValueDelegate bg= GetBooleanDelegate;
					LightweightBooleanType.SetDelegate bs= SetBooleanDelegate;
					LightweightBooleanType boolType= new LightweightBooleanType(bg, bs);

					// CivilCell.Create is the factory the lightweight class uses to make new
					// instances.
					m_class = ModelLightweightClass.Create<CivilCell>(CLASS_CivilCell, ECClassBinder<ECGeometricComponentBinder>.Class, false, CivilCell.Create);
					ECHelpers.SetClassIsGraphicAttribute(m_class);

					// add properties
					m_class.Add(new LightweightProperty(PROP_CivilCell_IsValid, boolType, PropertyIndex.IsValid));
					// setup delegates
					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
					}
				return m_class;
				}
			}

		/// <summary>
		/// Indexes other than IsValid are ignored. instanceData must be a CivilCell, or the as-cast
		/// yields null and the assignment throws.
		/// </summary>
		private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
			{
			switch((int)propertyData)
				{
				case (int)PropertyIndex.IsValid:
					(instanceData as CivilCell).IsValid = value;
					break;
				}
			}

		/// <summary>
		/// Any index other than IsValid returns false.
		/// </summary>
		private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
			{
			bool ret = false;
			switch((int)propertyData)
				{
				case (int)PropertyIndex.IsValid:
					ret = (instanceData as CivilCell).IsValid;
					break;
				}
			return ret;
			}

		/// <summary>
		/// Only the relationship class named "CivilCell__Boundary" maps to a holder; other
		/// relationships, or an instance that is not a CivilCell, give null. The relationship
		/// direction is not checked.
		/// </summary>
		private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
			{
			CivilCell cell = instance as CivilCell;
			if(null != cell && relation.RelationshipClass.Name == "CivilCell__Boundary")
				return cell.BoundaryHolder;
			return null;
			}
		/// <summary>
		/// Mirrors GetObjectHolder: the holder is stored only for "CivilCell__Boundary" on a
		/// CivilCell, and is otherwise dropped without error.
		/// </summary>
		private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
			{
			CivilCell cell = instance as CivilCell;
			if(null != cell && relation.RelationshipClass.Name == "CivilCell__Boundary")
				cell.BoundaryHolder = holder;
			}

		#endregion
		}
	}
