/*
 * Lazily builds and caches the lightweight class for variable slope definitions, derived from the
 * entity class, and wires two relationships onto fields of VariableSlopeDefinitionEntity. The
 * BaseProfileEntityRule relationship maps to a single object holder, while the
 * DistanceAlongSlopeEntity relationship maps to the VariableSlopes list and is matched only in the
 * Backward direction. Any other relationship gets null from the getters and is ignored by the
 * setters.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using System.Collections;
using System.Reflection;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Binder for the VariableSlopeDefinitionEntity ECClass.
	/// </summary>
	class ECVariableSlopeDefinitionEntityBinder
	{
		#region Private constants

		private const string CLASS_VariableSlopeDefinitionEntity = "VariableSlopeDefinitionEntity";
		public const string PROP_VariableSlopeDefinitionEntity_DistanceAlongSlopeEntries = "DistanceAlongSlopeEntries";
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
				// Built on first access only; the holder and list delegates are registered once
				// and every later call returns the cached class.
				if (m_class == null)
				{
					// create class
					m_class = ModelLightweightClass.Create(CLASS_VariableSlopeDefinitionEntity, ECClassBinder<Model.EC.ECEntityBinder>.Class, VariableSlopeDefinitionEntity.Create);
					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
					m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
				}

				return m_class;
			}
		}
		#endregion

		#region Set/Get delegates
		static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
		{
			// Matched by relationship name alone, so the holder is returned for either direction.
			if (relation.RelationshipClass.Name == "VariableSlopeDefinitionEntity__BaseProfileEntityRule")
			{
				// The ECSchema defines a unidirectional (Forward) relationship between VariableSlopeDefinition
				// and BaseProfile.
				return ((VariableSlopeDefinitionEntity)instance).BaseProfileEntityRuleHolder;
			}
			return null;
		}
		static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			if (relation.RelationshipClass.Name == "VariableSlopeDefinitionEntity__BaseProfileEntityRule")
			{
				((VariableSlopeDefinitionEntity)instance).BaseProfileEntityRuleHolder = holder;
			}
		}

		static IList GetObjectList (object instance, DirectedRelationship relation)
		{
			// A Forward query for the same relationship falls through and gets null.
			if (relation.RelationshipClass.Name == "VariableSlopeDefinitionEntity__DistanceAlongSlopeEntity"
				&& relation.RelatedDirection == RelatedInstanceDirection.Backward)
			{
				IList variableSlopes = ((VariableSlopeDefinitionEntity)instance).VariableSlopes;
				return variableSlopes;
			}

			return null;
		}

		static void SetObjectList (object instance, DirectedRelationship relation, IList list)
		{
			// The incoming list is handed to the VariableSlopes setter; a Forward direction or any
			// other relationship name leaves the entity untouched.
			if (relation.RelationshipClass.Name == "VariableSlopeDefinitionEntity__DistanceAlongSlopeEntity"
				&& relation.RelatedDirection == RelatedInstanceDirection.Backward)
			{
				// The ECSchema defines a unidirectional (Backward) relationship between VariableSlopeDefinition
				// and DistanceAlongSlopeEntity.
				((VariableSlopeDefinitionEntity)instance).VariableSlopes = list;
			}
		}
		#endregion
	}
}
