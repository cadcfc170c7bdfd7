/*
 * Describes several model-detailing object types to the lightweight class layer: conic slope
 * rules, culvert rules, culvert profile rules, the detailing model and portal entities. Each
 * binder builds its ModelLightweightClass the first time its Class property is read, while the
 * static field is still null, and caches it for later reads. Building a class names it, chains it
 * to a base class obtained from another binder, supplies a factory, and registers properties whose
 * reads and writes go through shared typed delegates that switch on a PropertyIndex stored as each
 * property's data. Relationship holders are wired through SetObjectHolderDelegates, which match
 * relationship class name and usually direction to choose the holder member. Portal entities also
 * get dirty checking through a TouchCount snapshot.
 */
using System;

using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry.Sel;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.LinearGeometry.Annotation;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting.Dimension;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Model.LinearGeometry.Complex;
using Bentley.RalmeNo.Model.Surface;
using Bentley.RalmeNo.Model.GraphicalFilters;
using Bentley.RalmeNo.Solids.ECLightweights;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Model.TMGraphicalFiltersModel;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
	#region ECConicSlopeRuleBinder

	/// <summary>
	/// Exposes ConicSlopeRule through nineteen lightweight properties (two string, five bool, one
	/// int, eleven double) and one relationship holder, all dispatched by PropertyIndex.
	/// </summary>
	internal class ECConicSlopeRuleBinder
	{
		#region ECInterface

		/// <summary>
		/// Each value is attached as propertyData to exactly one registered property and cast back
		/// inside the delegates. Every switch matches by member name, so reordering members changes
		/// no dispatch here.
		/// </summary>
		private enum PropertyIndex
		{
			Name,
			VerticalOffset,
			FixedElevation,
			Angle,
			BaseSlopeRate,
			SideSlopeRate,
			OrigOffset,
			StarOffset,
			IsFrustum,
			IsBooleanDTM,
			ConicHeight,
			FrustumHeight,
			IsXReverseDir,
			IsYReverseDir,
			IsClockWise,
			ElevationType,
			AngleInterval,
			TopRadiusPrimary,
			Description
		}

		/// <summary>
		/// These strings are the exposed property names. The delegates never see them, only the
		/// PropertyIndex, so changing a string renames the property without affecting which
		/// ConicSlopeRule member is read or written.
		/// </summary>
		private const string PROP_ConicSlope_Name = "ConicSlope_Name";
		private const string PROP_ConicSlope_VerticalOffset = "ConicSlope_VerticalOffset";
		private const string PROP_ConicSlope_FixedElevation = "ConicSlope_FixedElevation";
		private const string PROP_ConicSlope_Angle = "ConicSlope_Angle";
		private const string PROP_ConicSlope_BaseSlopeRate = "ConicSlope_BaseSlopeRate";
		private const string PROP_ConicSlope_SideSlopeRate = "ConicSlope_SidelopeRate";
		private const string PROP_ConicSlope_OrigOffset = "ConicSlope_OrigOffset";
		private const string PROP_ConicSlope_StarOffset = "ConicSlope_StarOffset";
		private const string PROP_ConicSlope_ElevationType = "ConicSlope_ElevationType";
		private const string PROP_ConicSlope_ConicHeight = "ConicSlope_ConicHeight";
		private const string PROP_ConicSlope_FrustumHeight = "ConicSlope_FrustumHeight";
		private const string PROP_ConicSlope_IsXReverseDir = "ConicSlope_IsXReverseDirection";
		private const string PROP_ConicSlope_IsYReverseDir = "ConicSlope_IsYReverseDirection";
		private const string PROP_ConicSlope_IsFrustum = "ConicSlope_IsFrustum";
		private const string PROP_ConicSlope_IsClockWise = "ConicSlope_IsClockWise";
		private const string PROP_ConicSlope_IsBooleanDTM = "ConicSlope_IsBooleanDTM";
		private const string PROP_ConicSlope_AngleInterval = "ConicSlope_AngleInterval";
		private const string PROP_ConicSlope_TopRadiusPrimary = "ConicSlope_TopRadiusPrimary";
		private const string PROP_ConicSlope_Description = "ConicSlope_Description";

		private const string CLASS_ConicSlopeRule = "ConicSlopeRule";

		/// <summary>
		/// Stays null until the first read of Class and then holds the one built class returned on
		/// every later read.
		/// </summary>
		private static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					// The base class comes from the ECEnhancedRuleBinder binder, so reading this
					// property also triggers that class's construction if it has not happened yet;
					// ConicSlopeRule.Create is the factory for new instances.
					m_class = ModelLightweightClass.Create<ConicSlopeRule>(CLASS_ConicSlopeRule, ECClassBinder<ECEnhancedRuleBinder>.Class, ConicSlopeRule.Create);

					// One string type serves both Name and Description; the getter, setter and
					// null check tell them apart only by the PropertyIndex attached to each
					// property below.
					LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
					stringType.IsNullDelegate = new IsNullDelegate(GetDescriptionIsNullDelegate);

                    m_class.Add(new LightweightProperty(PROP_ConicSlope_Name, stringType, PropertyIndex.Name));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_Description, stringType, PropertyIndex.Description));

                    // Five flags share this bool type. IsXReverseDir maps to the rule's
                    // IsReverseDir and IsYReverseDir to IsReverseDir2, as the bool delegates show.
                    LightweightBooleanType boolType = new LightweightBooleanType(GetBoolDelegate, SetBoolDelegate);
                    m_class.Add(new LightweightProperty(PROP_ConicSlope_IsClockWise, boolType, PropertyIndex.IsClockWise));
                    m_class.Add(new LightweightProperty(PROP_ConicSlope_IsFrustum, boolType, PropertyIndex.IsFrustum));
                    m_class.Add(new LightweightProperty(PROP_ConicSlope_IsXReverseDir, boolType, PropertyIndex.IsXReverseDir));
                    m_class.Add(new LightweightProperty(PROP_ConicSlope_IsYReverseDir, boolType, PropertyIndex.IsYReverseDir));
                    m_class.Add(new LightweightProperty(PROP_ConicSlope_IsBooleanDTM, boolType, PropertyIndex.IsBooleanDTM));

					// ElevationType is the only integer-typed property and is read and written as
					// a raw int.
					LightweightInt32Type int32Type = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
					m_class.Add(new LightweightProperty(PROP_ConicSlope_ElevationType, int32Type, PropertyIndex.ElevationType));

					// Eleven doubles share this type. OrigOffset maps to OriginOffset and
					// StarOffset to StartOffset in the double delegates.
					LightweightDoubleType doubleType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
					m_class.Add(new LightweightProperty(PROP_ConicSlope_FixedElevation, doubleType, PropertyIndex.FixedElevation));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_VerticalOffset, doubleType, PropertyIndex.VerticalOffset));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_Angle, doubleType, PropertyIndex.Angle));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_BaseSlopeRate, doubleType, PropertyIndex.BaseSlopeRate));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_SideSlopeRate, doubleType, PropertyIndex.SideSlopeRate));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_OrigOffset, doubleType, PropertyIndex.OrigOffset));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_StarOffset, doubleType, PropertyIndex.StarOffset));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_ConicHeight, doubleType, PropertyIndex.ConicHeight));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_FrustumHeight, doubleType, PropertyIndex.FrustumHeight));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_AngleInterval, doubleType, PropertyIndex.AngleInterval));
					m_class.Add(new LightweightProperty(PROP_ConicSlope_TopRadiusPrimary, doubleType, PropertyIndex.TopRadiusPrimary));

					// Without this registration the creating-rule relationship would have no
					// member to bind its holder to.
					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
				}

				return m_class;
			}
		}

		/// <summary>
		/// Reports yes when the member selected by the index is null and no otherwise. Example:
		/// Name "C1" with Description null gives no for Name and yes for Description. Any index
		/// other than Name or Description reports yes.
		/// </summary>
		public static LWIsNullReturnValue GetDescriptionIsNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
			switch ((PropertyIndex)propertyData)
			{
				case PropertyIndex.Name:
                    if ((instanceData as ConicSlopeRule).ConicSlopeName == null)
						return LWIsNullReturnValue.yes;
					else
						return LWIsNullReturnValue.no;

                case PropertyIndex.Description:
                    if ((instanceData as ConicSlopeRule).Description == null)
						return LWIsNullReturnValue.yes;
					else
						return LWIsNullReturnValue.no;

				default:
					break;
			}
			return LWIsNullReturnValue.yes;
		}
		
		#endregion

		#region LW Property Delegate

		/// <summary>
		/// Returns null when the instance is not a ConicSlopeRule or the index is not one of the
		/// two string properties, which agrees with the null check answering yes in those cases.
		/// </summary>
		private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
            ConicSlopeRule crule = instanceData as ConicSlopeRule;
			if (null != crule)
			{
				switch ((PropertyIndex)propertyData)
				{
					case PropertyIndex.Name:
                        return crule.ConicSlopeName;
                    case PropertyIndex.Description:
                        return crule.Description;
					default:
						break;
				}
			}
			return null;
		}

		/// <summary>
		/// Only Name and Description write a value; any other index leaves the rule unchanged.
		/// </summary>
		private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
		{
            ConicSlopeRule crule = instanceData as ConicSlopeRule;
			switch ((PropertyIndex)propertyData)
			{
		        case PropertyIndex.Name:
                    crule.ConicSlopeName = value; break;
                case PropertyIndex.Description:
                    crule.Description = value; break;
        		default:
					break;
			}
		}

		/// <summary>
		/// Returns 0.0 when the instance is not a ConicSlopeRule or the index is not a double
		/// property, so a 0.0 read cannot be told apart from a stored zero.
		/// </summary>
		private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
            ConicSlopeRule crule = instanceData as ConicSlopeRule;
			if (null != crule)
			{
				switch ((PropertyIndex)propertyData)
				{
					case PropertyIndex.VerticalOffset:
                        return crule.VerticalOffset;
					case PropertyIndex.Angle:
                        return crule.Angle;
                    case PropertyIndex.BaseSlopeRate:
                        return crule.BaseSlopeRate;
                    case PropertyIndex.SideSlopeRate:
                        return crule.SideSlopeRate;
                    case PropertyIndex.OrigOffset:
                        return crule.OriginOffset;
                    case PropertyIndex.StarOffset:
                        return crule.StartOffset;
					case PropertyIndex.ConicHeight:
                        return crule.ConicHeight;
					case PropertyIndex.FrustumHeight:
                        return crule.FrustumHeight;
					case PropertyIndex.AngleInterval:
                        return crule.AngleInterval;
					case PropertyIndex.TopRadiusPrimary:
                        return crule.TopRadiusPrimary;
					case PropertyIndex.FixedElevation:
                        return crule.FixedElevation;

					default:
						break;
				}
			}
			return 0.0;
		}

		/// <summary>
		/// The switch has no default, so an index outside the eleven double properties falls
		/// through without writing anything.
		/// </summary>
		private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
		{
            ConicSlopeRule crule = instanceData as ConicSlopeRule;
			switch ((PropertyIndex)propertyData)
			{
				case PropertyIndex.VerticalOffset:
                    crule.VerticalOffset = value; break;
				case PropertyIndex.Angle:
					crule.Angle = value; break;
                case PropertyIndex.BaseSlopeRate:
                    crule.BaseSlopeRate = value; break;
                case PropertyIndex.SideSlopeRate:
                    crule.SideSlopeRate = value; break;
                case PropertyIndex.OrigOffset:
                    crule.OriginOffset = value; break;
                case PropertyIndex.StarOffset:
                    crule.StartOffset = value; break;
				case PropertyIndex.ConicHeight:
					crule.ConicHeight = value; break;
				case PropertyIndex.FrustumHeight:
					crule.FrustumHeight= value; break;
				case PropertyIndex.AngleInterval:
					crule.AngleInterval = value; break;
				case PropertyIndex.TopRadiusPrimary:
					crule.TopRadiusPrimary = value; break;
				case PropertyIndex.FixedElevation:
					crule.FixedElevation = value; break;
			}
		}

		/// <summary>
		/// Returns false for any index that is not one of the five flags.
		/// </summary>
		private static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
            ConicSlopeRule crule = instanceData as ConicSlopeRule;
			switch ((PropertyIndex)propertyData)
			{
				case PropertyIndex.IsClockWise:
                    return crule.IsClockWise;
				case PropertyIndex.IsFrustum:
					return crule.IsFrustum;
				case PropertyIndex.IsXReverseDir:
                    return crule.IsReverseDir;
				case PropertyIndex.IsYReverseDir:
				    return crule.IsReverseDir2;
				case PropertyIndex.IsBooleanDTM:
					return crule.IsBooleanDTM;

				default:
					break;
			}
			return false;
		}

		private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
		{
            ConicSlopeRule crule = instanceData as ConicSlopeRule;
			switch ((PropertyIndex)propertyData)
			{
				case PropertyIndex.IsClockWise:
                    crule.IsClockWise = value; break;
				case PropertyIndex.IsFrustum:
					crule.IsFrustum = value; break;
				case PropertyIndex.IsXReverseDir:
                    crule.IsReverseDir = value; break;
				case PropertyIndex.IsYReverseDir:
                    crule.IsReverseDir2 = value; break;
				case PropertyIndex.IsBooleanDTM:
					crule.IsBooleanDTM = value; break;
			}
		}

		/// <summary>
		/// Returns 0 when the instance is not a ConicSlopeRule or the index is not ElevationType.
		/// </summary>
		private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
            ConicSlopeRule crule = instanceData as ConicSlopeRule;
			if (null != crule)
			{
				switch ((PropertyIndex)propertyData)
				{
					case PropertyIndex.ElevationType:
                        return crule.ElevationType;
					default:
						break;
				}
			}

			return 0;
		}

		/// <summary>
		/// Writes only when the instance is a ConicSlopeRule and the index is ElevationType; other
		/// calls change nothing.
		/// </summary>
		private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
		{
            ConicSlopeRule crule = instanceData as ConicSlopeRule;
            if (crule != null)
            {
    			switch ((PropertyIndex)propertyData)
    			{
                    case PropertyIndex.ElevationType:
                        crule.ElevationType = value;
                        break;
    			}
            }
		}

		/// <summary>
		/// Only the backward direction of the named creating-rule relationship maps to
		/// CSlopeHolder. The forward direction, another relationship, or a non-rule instance
		/// returns null.
		/// </summary>
		private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation )
		{
			ConicSlopeRule conicRule = instance as ConicSlopeRule;
			if( conicRule != null && relation.RelationshipClass.Name == "REL_ConicSlopeEntity__CreatingRuleEntity" && relation.RelatedDirection == RelatedInstanceDirection.Backward )
				return conicRule.CSlopeHolder;
			return null;
		}

		/// <summary>
		/// Uses the same name and direction test as the getter, so a holder stored here is returned
		/// by GetObjectHolder for that same relationship.
		/// </summary>
		private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			ConicSlopeRule conicRule = instance as ConicSlopeRule;
			if(conicRule != null && relation.RelationshipClass.Name == "REL_ConicSlopeEntity__CreatingRuleEntity" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
                conicRule.CSlopeHolder = holder;
		}		

		#endregion

	}

	#endregion ECConicSlopeRuleBinder

	#region ECCulvertProfileRuleBinder

	/// <summary>
	/// Adds no properties or holder delegates of its own; CulvertProfileRule gets all of its
	/// members from the class built by ECBaseProfileEntityRuleBinder.
	/// </summary>
	public class ECCulvertProfileRuleBinder
	{
		private const string Class_CulvertProfileRule = "CulvertProfileRule";
        private static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					m_class = ModelLightweightClass.Create<CulvertProfileRule>(Class_CulvertProfileRule, ECBaseProfileEntityRuleBinder.Class, CulvertProfileRule.Create);
				}
				return m_class;
			}
		}
	}
	#endregion ECCulvertProfileRuleBinder

	#region ECCulvertRuleBinder

	/// <summary>
	/// Exposes CulvertRule through two properties, TemplateName and Length, and one holder for the
	/// corridor relationship.
	/// </summary>
	internal class ECCulvertRuleBinder
	{
		#region ECInterface

		/// <summary>
		/// CulvertLength is registered under the property name "Length", and TemplateName under
		/// "TemplateName".
		/// </summary>
		private enum PropertyIndex
		{
			CulvertLength,
			TemplateName,
			Description
		}

		private const string PROP_Length = "Length";
		private const string PROP_TemplateName = "TemplateName";

		private const string CLASS_CulvertRule = "CulvertRule";

		private static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					// Reading ECCorridorControlingRuleBinder.Class here builds the base class
					// first if needed; CulvertRule.Create is the factory.
					m_class = ModelLightweightClass.Create<CulvertRule>(CLASS_CulvertRule, ECCorridorControlingRuleBinder.Class, CulvertRule.Create);

					LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
					stringType.IsNullDelegate = new IsNullDelegate(GetDescriptionIsNullDelegate);

                    m_class.Add(new LightweightProperty(PROP_TemplateName, stringType, PropertyIndex.TemplateName));

					LightweightDoubleType doubleType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
					m_class.Add(new LightweightProperty(PROP_Length, doubleType, PropertyIndex.CulvertLength));

					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
				}

				return m_class;
			}
		}

		/// <summary>
		/// Yes unless the index is TemplateName and the rule's TemplateName is non-null. Example:
		/// TemplateName "Box" gives no, and TemplateName null gives yes.
		/// </summary>
		public static LWIsNullReturnValue GetDescriptionIsNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
			if ((PropertyIndex)propertyData == PropertyIndex.TemplateName)
			{
				if ((instanceData as CulvertRule).TemplateName == null)
					return LWIsNullReturnValue.yes;
				else
					return LWIsNullReturnValue.no;
			}
			return LWIsNullReturnValue.yes;
		}
		
		#endregion

		#region LW Property Delegate

		/// <summary>
		/// The null-conditional access makes a non-CulvertRule instance read as null rather than
		/// throw.
		/// </summary>
		private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
			if ((PropertyIndex)propertyData == PropertyIndex.TemplateName)
				return (instanceData as CulvertRule)?.TemplateName;
			return null;
		}

		/// <summary>
		/// Writes only when the instance is a CulvertRule and the index is TemplateName; other
		/// calls change nothing.
		/// </summary>
		private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
		{
            var culvertRule = instanceData as CulvertRule;
			if (null != culvertRule && (PropertyIndex)propertyData == PropertyIndex.TemplateName)
			{
                culvertRule.TemplateName = value;
			}
		}
		/// <summary>
		/// Returns 0.0 unless the instance is a CulvertRule and the index is CulvertLength.
		/// </summary>
		private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
            var culvertRule = instanceData as CulvertRule;
			if (null != culvertRule && (PropertyIndex)propertyData == PropertyIndex.CulvertLength)
			{
				return culvertRule.CulvertLength;
			}
			return 0.0;
		}

		private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
		{
            var culvertRule = instanceData as CulvertRule;
			if ((PropertyIndex)propertyData == PropertyIndex.CulvertLength)
			{
                culvertRule.CulvertLength = value;
			}
		}

		/// <summary>
		/// Unlike the conic slope binder, this matches the forward direction of
		/// "CorridorControlingRule__Corridor", mapping it to TargetCorridorHolder; every other case
		/// returns null.
		/// </summary>
		private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation )
		{
			CulvertRule cRule = instance as CulvertRule;
			if( cRule != null && relation.RelationshipClass.Name == "CorridorControlingRule__Corridor" && relation.RelatedDirection == RelatedInstanceDirection.Forward )
				return cRule.TargetCorridorHolder;
			return null;
		}

		/// <summary>
		/// Uses the same relationship name and direction as the getter, so a stored holder reads
		/// back through GetObjectHolder.
		/// </summary>
		private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			CulvertRule cRule = instance as CulvertRule;
			if(cRule != null && relation.RelationshipClass.Name == "CorridorControlingRule__Corridor" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
				cRule.TargetCorridorHolder = holder;
		}		

		#endregion

	}

	#endregion ECCulvertRuleBinder

	#region LW ECModelDetailingModelBinder

	/// <summary>
	/// Gives ModelDetailingModel a class with no properties of its own and three holder-backed
	/// relationships: the geometry model, the portal name set and the conic slope name set.
	/// </summary>
	internal class ECModelDetailingModelBinder
	{
		#region ECInterface

		private static ModelLightweightClass s_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (s_class == null)
				{
					// The base class comes from the ECDataSetModelBinder binder;
					// ModelDetailingModel.Create is the factory.
					s_class = ModelLightweightClass.Create<ModelDetailingModel>("ModelDetailingModel", ECClassBinder<ECDataSetModelBinder>.Class, ModelDetailingModel.Create);

					s_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
				}
				return s_class;
			}
		}

		#endregion

		#region wrapper relationship holder interface

		/// <summary>
		/// Each relationship name selects one holder, but only in the forward direction. A backward
		/// relation breaks out of the switch and falls to the final null, as do unknown names and
		/// non-model instances.
		/// </summary>
		private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
		{
			ModelDetailingModel model = instance as ModelDetailingModel;
			if (null != model)
			{
				switch (relation.RelationshipClass.Name)
				{
                    case "ModelDetailingModel__GeometryModel":
						if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
							return model.GeometricModelHolder;
						break;
                    case "ModelDetailingModel__PortalEntityNameSet":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            return model.PortalEntityNamesetHolder;
                        break;
                    case "ModelDetailingModel__ConicSlopeEntityNameSet":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            return model.ConicSlopeEntityNameSetHolder;
                        break;

					default:
						break;
				}
			}
			return null;
		}

		/// <summary>
		/// Mirrors the getter's name and direction tests, so a holder is stored only where
		/// GetObjectHolder would later find it; unmatched relationships are ignored.
		/// </summary>
		private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			ModelDetailingModel model = instance as ModelDetailingModel;
            if ( model != null )
            {
				switch (relation.RelationshipClass.Name)
				{
                    case "ModelDetailingModel__GeometryModel":
						if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
							model.GeometricModelHolder = holder;
						break;
                    case "ModelDetailingModel__PortalEntityNameSet":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            model.PortalEntityNamesetHolder = holder;
                        break;
                    case "ModelDetailingModel__ConicSlopeEntityNameSet":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            model.ConicSlopeEntityNameSetHolder = holder;
                        break;
				}
            }
		}



		#endregion wrapper relationship holder interface

	}

	#endregion

	#region PortalEntityBinder

	/// <summary>
	/// Binds PortalEntity as a graphic component with dirty checking based on TouchCount and with
	/// holders for its rule and parametric cell relationships.
	/// </summary>
	public class ECPortalBinder
	{
		/// <summary>
		/// Captures only TouchCount. Example: snapshot taken at 3 and the entity later at 5 means
		/// IsDifferent returns true, and RestoreObjectFrom sets the entity back to 3.
		/// </summary>
		private class SnapShot : ObjectSnapShot
		{
			private int m_touchCount;

			public SnapShot(PortalEntity ent)
			{
				m_touchCount = ent.TouchCount;
			}

			public override bool IsDifferent(object obj)
			{
				// The direct cast requires obj to be a PortalEntity and throws
				// InvalidCastException otherwise.
				PortalEntity ent = (PortalEntity)obj;
				return m_touchCount != ent.TouchCount;
			}

			public override void RestoreObjectFrom(object obj)
			{
				PortalEntity ent = (PortalEntity)obj;
				ent.TouchCount = m_touchCount;
			}
		}

		#region Lightweight datatype Portal table

		private const string CLASS_Portal = "Portal";

		private static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					// Reading ECGeometricComponentBinder's class builds the base first if needed;
					// PortalEntity.Create is the factory.
					m_class = ModelLightweightClass.Create<PortalEntity>(CLASS_Portal, ECClassBinder<ECGeometricComponentBinder>.Class, PortalEntity.Create);
					ECHelpers.SetClassIsGraphicAttribute(m_class);
					// GetSnapShot supplies the state used for change detection, so the only change
					// it can report is a change in TouchCount.
					m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
				}

				return m_class;
			}
		}
		#endregion Lightweight datatype Portal table

		/// <summary>
		/// Matches on relationship name only, with no direction test, so either direction of each
		/// relationship writes the same holder; unknown names and non-portal instances are ignored.
		/// </summary>
		private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			PortalEntity Entity = instance as PortalEntity;
			if( Entity != null )
			{
				switch( relation.RelationshipClass.Name )
				{
					case "PortalEntity__PortalRule":
						Entity.RuleHolder = holder;
						break;
					case "PortalEntity__ParametricCellEntity":
						Entity.ParametricCellHolder = holder;
						break;
				}
			}
		}

		/// <summary>
		/// Like the setter, this ignores direction, so both directions of a relationship return the
		/// same holder; unmatched cases return null.
		/// </summary>
		private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
		{
			PortalEntity Entity = instance as PortalEntity;
			if( Entity != null )
			{
				switch( relation.RelationshipClass.Name )
				{
					case "PortalEntity__PortalRule":
						return Entity.RuleHolder;
					case "PortalEntity__ParametricCellEntity":
						return Entity.ParametricCellHolder;
				}
			}
			return null;
		}

		/// <summary>
		/// Builds a new snapshot on every call, capturing TouchCount at that moment; obj must be a
		/// PortalEntity for the cast to succeed.
		/// </summary>
		private static ObjectSnapShot GetSnapShot(object obj)
		{
			return new ECPortalBinder.SnapShot((PortalEntity)obj);
		}
		private static void CopyContent(object targetObject, object sourceObject)
		{
		}

		private static void Dispose(object obj)
		{
		}

	}

	#endregion

}
