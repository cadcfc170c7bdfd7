/*
 * Lazily builds and caches the lightweight class for the distance-along-slope rule, derived from
 * the enhanced rule class, and gives it a single option-typed SlopeStyle property. Reads and
 * writes of that property reach the two static option delegates, which cast the property data back
 * to PropertyIndex and move an option handle into or out of the rule's SlopeStyle entry.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Binder for the DistanceAlongSlopeEntityRule ECClass.
	/// </summary>
	class ECDistanceAlongSlopeEntityRuleBinder
	{
		#region Private constants

		private const string CLASS_DistanceAlongSlopeEntityRule = "DistanceAlongSlopeEntityRule";
		private const string PROP_DistanceAlongSlopeEntityRule_SlopeStyle = "SlopeStyle";

		#endregion

		#region Private data

		/// <summary>
		/// Its value is handed to LightweightProperty as the property data and comes back to both
		/// option delegates, which cast it to choose the field; SlopeStyle is the only member.
		/// </summary>
		private enum PropertyIndex
		{
			SlopeStyle = 0
		}

		#region Static data

		private static ModelLightweightClass m_class = null;

		#endregion

		#endregion

		#region Public properties

		/// <summary>
		/// Gets the class instantiated by this binder.
		/// </summary>
		public static ModelLightweightClass Class
		{
			get
			{
				// The class is built only on the first call; later calls return the cached
				// instance, so the property is added once.
				if (m_class == null)
				{
					// create class
					m_class = ModelLightweightClass.Create(CLASS_DistanceAlongSlopeEntityRule, ECClassBinder<Model.EC.ECEnhancedRuleBinder>.Class, DistanceAlongSlopeEntityRule.Create);

					// property delegates
					LightweightOptionType.ValueDelegate getOption = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
					LightweightOptionType.SetDelegate setOption = new LightweightOptionType.SetDelegate(SetOptionDelegate);
					LightweightOptionType dynCLOption = new LightweightOptionType(getOption, setOption);
					LightweightProperty property;
					property = new LightweightProperty(PROP_DistanceAlongSlopeEntityRule_SlopeStyle, dynCLOption, PropertyIndex.SlopeStyle);
					m_class.Add(property);
				}

				return m_class;
			}
		}
		#endregion

		#region OptionType handlers
		/// <summary>
		/// Delegate to get the slope style option.
		/// </summary>
		public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex,
									IECPropertyValue propValue)
		{
			// Any index other than SlopeStyle yields a null handle.
			if ((PropertyIndex)propertyData == PropertyIndex.SlopeStyle)
			{
				OptionEntry<ComplexSlopeStyle> option = ((DistanceAlongSlopeEntityRule)instanceData).SlopeStyle;
				optionEntryHandle = option.OptionEntryHandle;
			}
			else
			{
				optionEntryHandle = null;
			}
		}

		/// <summary>
		/// Delegate to set the slope style option.
		/// </summary>
		public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex,
									IECPropertyValue propValue,
									OptionEntryHandle value)
		{
			// The incoming handle is wrapped in a new OptionEntry that replaces the rule's
			// SlopeStyle; other indices are ignored.
			if ((PropertyIndex)propertyData == PropertyIndex.SlopeStyle)
			{
				((DistanceAlongSlopeEntityRule)instanceData).SlopeStyle = new OptionEntry<ComplexSlopeStyle>(value);
			}
		}
		#endregion
	}
}
