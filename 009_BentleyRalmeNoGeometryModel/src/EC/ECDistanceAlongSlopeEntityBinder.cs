using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Binder for the DistanceAlongSlopeEntity ECClass.
	/// </summary>
	class ECDistanceAlongSlopeEntityBinder
	{
		#region Private constants

		private const string CLASS_DistanceAlongSlopeEntity = "DistanceAlongSlopeEntity";

		#endregion

		#region Static data

		private static ModelLightweightClass m_class = null;

		#endregion

		#region Public properties

		/// <summary>
		/// Gets the class instantiated by this binder.
		/// </summary>
		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					// create class
					m_class = ModelLightweightClass.Create(CLASS_DistanceAlongSlopeEntity, ECClassBinder<Model.EC.ECEntityBinder>.Class, true, DistanceAlongSlopeEntity.Create);
					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
				}

				return m_class;
			}
		}
		#endregion

		#region Set/Get delegates
		static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
		{
			// Each relationship name maps to its own holder. Unknown names return null when read
			// and are ignored when set.
			switch (relation.RelationshipClass.Name)
			{
				case "DistanceAlongSlopeEntity__DistanceAlongSlopeEntityRule":
					// The ECSchema defines a unidirectional (Forward) relationship between DistanceAlongSlope
					// and DistanceAlongSlopeRule. DistanceAlongSlope does not know about its parent (in the case of a 
					// corridor parent rule set).
					return ((DistanceAlongSlopeEntity)instance).DistanceAlongSlopeEntityRuleHolder;
				case "DistanceAlongSlopeEntity__VariableSlopeDefinitionEntity":
					// The ECSchema defines a unidirectional (Forward) relationship between DistanceAlongSlope
					// and VariableSlopeDefinition.
					return ((DistanceAlongSlopeEntity)instance).ParentVariableSlopeDefinitionEntityHolder;
				default:
					return null;
			}
		}
		static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			switch (relation.RelationshipClass.Name)
			{
				case "DistanceAlongSlopeEntity__DistanceAlongSlopeEntityRule":
					((DistanceAlongSlopeEntity)instance).DistanceAlongSlopeEntityRuleHolder = holder;
					break;
				case "DistanceAlongSlopeEntity__VariableSlopeDefinitionEntity":
					((DistanceAlongSlopeEntity)instance).ParentVariableSlopeDefinitionEntityHolder = holder;
					break;
			}
		}
		#endregion
	}
}
