/*
 * Builds, on first use, the lightweight EC class for Pnt2dToLinElemPositionOffsetRule on top of
 * the ECBasePnt2dHorizontalRuleBinder class. It registers two properties: an option-typed
 * DistanceType and a boolean stored under the IsOffsetValue name. Each property carries a
 * PropertyIndex as its property data. The static delegates cast that value back and compare it to
 * choose which member of the rule to read or write.
 */
#pragma warning disable 0419

using System;


using Bentley.Logging;

using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	public class ECPnt2dToLinElemPositionOffsetRuleBinder
	{
		const string CLASS_Pnt2dToLinElemPositionOffsetRule = "Pnt2dToLinElemPositionOffsetRule";
		const string PROP_Pnt2dToLinElemPositionOffsetRule_DistanceValue = "DistanceValue";
		const string PROP_Pnt2dToLinElemPositionOffsetRule_OffsetValue = "OffsetValue";
		const string PROP_Pnt2dToLinElemPositionOffsetRule_DistanceType = "DistanceType";
		const string PROP_Pnt2dToLinElemPositionOffsetRule_IsOffsetValue = "IsOffsetValue";

		/// <summary>
		/// These values are passed as property data. Only DistanceType and IsOffsetFixed are
		/// matched by the delegates below.
		/// </summary>
		enum PropertyIndex
		{
			DistanceValue = 1,
			DistanceType,
			OffsetValue,
			IsOffsetFixed,
		};

		static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					m_class = ModelLightweightClass.Create<Pnt2dToLinElemPositionOffsetRule> (CLASS_Pnt2dToLinElemPositionOffsetRule, ECBasePnt2dHorizontalRuleBinder.Class, Pnt2dToLinElemPositionOffsetRule.Create);

					LightweightProperty property;

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionOffsetRule_DistanceType, new LightweightOptionType (GetOptionDelegate, SetOptionDelegate), PropertyIndex.DistanceType);
					m_class.Add (property);

					// The EC property name comes from the IsOffsetValue constant, while the index,
					// and therefore the member read and written, is IsOffsetFixed.
					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionOffsetRule_IsOffsetValue, new LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate), PropertyIndex.IsOffsetFixed);
					m_class.Add (property);
				}

				return m_class;
			}
		}

	  //************************************************************************
		static bool GetBooleanDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
		{ return (((PropertyIndex) propertyData) == PropertyIndex.IsOffsetFixed) ? (instanceData as Pnt2dToLinElemPositionOffsetRule).IsOffsetFixed : false; }
	  //************************************************************************
		static void SetBooleanDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, bool value)
		{
			// For any index other than IsOffsetFixed the write is skipped, just as the getter
			// above returns false for it.
			if (((PropertyIndex) propertyData) == PropertyIndex.IsOffsetFixed)
				(instanceData as Pnt2dToLinElemPositionOffsetRule).IsOffsetFixed = value;
		}

		/// <summary>
		/// Hands out the handle of the rule's current DistanceTypeOption. For any other index the
		/// out parameter is set to null, since C# requires it to be assigned on every path.
		/// </summary>
		public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propValue)
		{
			if (((PropertyIndex) propertyData) == PropertyIndex.DistanceType)
			{
			  {
				OptionEntry<Pnt2dToLinElemPositionOffsetRule.DistanceType> optionEntry = (instanceData as Pnt2dToLinElemPositionOffsetRule).DistanceTypeOption;
				optionEntryHandle = optionEntry.OptionEntryHandle;
			  }
			}
			else { optionEntryHandle = null; }
		}

		/// <summary>
		/// Wraps the incoming handle in a new OptionEntry and replaces the rule's option with it.
		/// Other indexes change nothing.
		/// </summary>
		public static void SetOptionDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
		{
			if (((PropertyIndex) propertyData) == PropertyIndex.DistanceType)
			{
			  {
				(instanceData as Pnt2dToLinElemPositionOffsetRule).DistanceTypeOption = new OptionEntry<Pnt2dToLinElemPositionOffsetRule.DistanceType> (value);
			  }
			}
		}
	}
}
