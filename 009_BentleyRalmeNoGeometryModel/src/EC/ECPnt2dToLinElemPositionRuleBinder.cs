/*
 * Builds, on first use, the lightweight EC class for Pnt2dToLinElemPositionRule, deriving from the
 * ECBasePnt2dHorizontalRuleBinder class. It registers nine properties of option, point, boolean,
 * integer, double and string type. Each property carries a PropertyIndex as its property data, and
 * the typed static delegates cast it back and compare it to pick which member of the rule to read
 * or write. UserPoint, UserPointFixed and NoOfSegmentsInGeometry are also passed to
 * ECHelpers.SetPropertyIgnoreInSnapShot. The segment tag moves between a GeometryTag and its
 * string form.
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
	public class ECPnt2dToLinElemPositionRuleBinder
	{
		const string CLASS_Pnt2dToLinElemPositionRule = "Pnt2dToLinElemPositionRule";
		const string PROP_Pnt2dToLinElemPositionRule_PositionType = "PositionType";
		const string PROP_Pnt2dToLinElemPositionRule_UserPoint = "UserPoint";
		const string PROP_Pnt2dToLinElemPositionRule_UserPointFixed = "UserPointFixed";
		const string PROP_Pnt2dToLinElemPositionRule_NoOfSegmentsInGeometry = "NoOfSegmentsInGeometry";
		const string PROP_Pnt2dToLinElemPositionRule_SegmentIndex = "SegmentIndex";
		const string PROP_Pnt2dToLinElemPositionRule_SegmentTag = "SegmentTag";
		const string PROP_Pnt2dToLinElemPositionRule_KeyPointDivisor = "KeyPointDivisor";
		const string PROP_Pnt2dToLinElemPositionRule_KeyPointIndex = "KeyPointIndex";
		const string PROP_Pnt2dToLinElemPositionRule_NearPointRatio = "NearPointRatio";

		/// <summary>
		/// Values start at 0 and need only be distinct, because the delegates only compare them.
		/// </summary>
		enum PropertyIndex
		{
			PositionType,
			UserPoint,
			UserPointFixed,
			NoOfSegmentsInGeometry,
			SegmentIndex,
			KeyPointDivisor,
			KeyPointIndex,
			NearPointRatio,
			SegmentTag,
		};

		static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					m_class = ModelLightweightClass.Create<Pnt2dToLinElemPositionRule> (CLASS_Pnt2dToLinElemPositionRule, ECBasePnt2dHorizontalRuleBinder.Class, Pnt2dToLinElemPositionRule.Create);

					LightweightProperty property;

					// PositionType is the only option property, so the option delegates below test
					// for that single index.
					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_PositionType, new LightweightOptionType (GetOptionDelegate, SetOptionDelegate), PropertyIndex.PositionType);
					m_class.Add (property);

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_UserPoint, new LightweightDPoint3dType (GetPoint3dDelegate, SetPoint3dDelegate), PropertyIndex.UserPoint);
					ECHelpers.SetPropertyIgnoreInSnapShot (property);
					m_class.Add (property);

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_UserPointFixed, new LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate), PropertyIndex.UserPointFixed);
					ECHelpers.SetPropertyIgnoreInSnapShot (property);
					m_class.Add (property);

				  {
					// One integer type object, with one delegate pair, is shared by all four Int32
					// properties. The delegates tell them apart by the PropertyIndex each property
					// carries.
					LightweightInt32Type int32Type = new LightweightInt32Type (GetInt32Delegate, SetInt32Delegate);

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_NoOfSegmentsInGeometry, int32Type, PropertyIndex.NoOfSegmentsInGeometry);
					ECHelpers.SetPropertyIgnoreInSnapShot (property);
					m_class.Add (property);

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_SegmentIndex, int32Type, PropertyIndex.SegmentIndex);
					m_class.Add (property);

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_KeyPointDivisor, int32Type, PropertyIndex.KeyPointDivisor);
					m_class.Add (property);

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_KeyPointIndex, int32Type, PropertyIndex.KeyPointIndex);
					m_class.Add (property);
				  }

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_NearPointRatio, new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate), PropertyIndex.NearPointRatio);
					m_class.Add (property);

				  {
					LightweightStringType stringType = new LightweightStringType (GetStringDelegate, SetStringDelegate);
					// IsNullDelegate lets the EC layer report the property as null whenever the
					// rule's SegmentTag is null.
					stringType.IsNullDelegate = IsStringNull;

					property = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_SegmentTag, stringType, PropertyIndex.SegmentTag);
					m_class.Add (property);
				  }
				}

				return m_class;
			}
		}

	  //************************************************************************
		static Int32 GetInt32Delegate (Object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
		{
			// SegmentIndex is read through GetSegmentIndexForBinder, whereas the setter assigns
			// SegmentIndex directly. An index with no integer case trips Debug.Assert in debug
			// builds and returns 0.
			switch ((PropertyIndex) propertyData)
			{
			case PropertyIndex.NoOfSegmentsInGeometry:	 return (instanceData as Pnt2dToLinElemPositionRule).NoOfSegmentsInGeometry;
			case PropertyIndex.SegmentIndex:		 return (instanceData as Pnt2dToLinElemPositionRule).GetSegmentIndexForBinder ();
			case PropertyIndex.KeyPointDivisor:		 return (instanceData as Pnt2dToLinElemPositionRule).KeyPointDivisor;
			case PropertyIndex.KeyPointIndex:		 return (instanceData as Pnt2dToLinElemPositionRule).KeyPointIndex;
			default: { System.Diagnostics.Debug.Assert (false); return 0; }
			}
		}

	  //************************************************************************
		static void SetInt32Delegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Int32 value)
		{
			// An unlisted index asserts in debug builds and otherwise leaves the rule unchanged.
			switch ((PropertyIndex) propertyData)
			{
			case PropertyIndex.NoOfSegmentsInGeometry:	 (instanceData as Pnt2dToLinElemPositionRule).NoOfSegmentsInGeometry = value; break;
			case PropertyIndex.SegmentIndex:		 (instanceData as Pnt2dToLinElemPositionRule).SegmentIndex = value; break;
			case PropertyIndex.KeyPointDivisor:		 (instanceData as Pnt2dToLinElemPositionRule).KeyPointDivisor = value; break;
			case PropertyIndex.KeyPointIndex:		 (instanceData as Pnt2dToLinElemPositionRule).KeyPointIndex = value; break;
			default: { System.Diagnostics.Debug.Assert (false); break; }
			}
		}

	  //************************************************************************
		static double GetDoubleDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
		{ return (((PropertyIndex) propertyData) == PropertyIndex.NearPointRatio) ? (instanceData as Pnt2dToLinElemPositionRule).NearPointRatio : 0; }
	  //************************************************************************
		static void SetDoubleDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, double value)
		{
			// NearPointRatio is the only double property. The getter returns 0 for any other
			// index, and the setter ignores it.
			if (((PropertyIndex) propertyData) == PropertyIndex.NearPointRatio)
				(instanceData as Pnt2dToLinElemPositionRule).NearPointRatio = value;
		}

	  //************************************************************************
		static bool GetBooleanDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
		{ return (((PropertyIndex) propertyData) == PropertyIndex.UserPointFixed) ? (instanceData as Pnt2dToLinElemPositionRule).UserPointFixed : false; }
	  //************************************************************************
		static void SetBooleanDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, bool value)
		{
			// Only UserPointFixed is written; for other indexes the getter above returns false and
			// this setter does nothing.
			if (((PropertyIndex) propertyData) == PropertyIndex.UserPointFixed)
				(instanceData as Pnt2dToLinElemPositionRule).UserPointFixed = value;
		}

		/// <summary>
		/// Returns the handle of the rule's current PositionTypeOption, or null for any other
		/// index.
		/// </summary>
		public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propValue)
		{
			if (((PropertyIndex) propertyData) == PropertyIndex.PositionType)
			{
			  {
				OptionEntry<SnapPositionType> optionEntry = (instanceData as Pnt2dToLinElemPositionRule).PositionTypeOption;
				optionEntryHandle = optionEntry.OptionEntryHandle;
			  }
			}
			else { optionEntryHandle = null; }
		}

		/// <summary>
		/// A new OptionEntry&lt;SnapPositionType&gt; built from the handle replaces the rule's
		/// option. Other indexes are ignored.
		/// </summary>
		public static void SetOptionDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
		{
			if (((PropertyIndex) propertyData) == PropertyIndex.PositionType)
			{
			  {
				(instanceData as Pnt2dToLinElemPositionRule).PositionTypeOption = new OptionEntry<SnapPositionType> (value);
			  }
			}
		}

		/// <summary>
		/// propertyData is not checked because UserPoint is the only point property. The out value
		/// is rebuilt from the stored point's X, Y and Z.
		/// </summary>
		static void GetPoint3dDelegate (out DPoint3d point, object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
		{
			DPoint3d localDPoint3d = (instanceData as Pnt2dToLinElemPositionRule).UserPoint;
			point = new DPoint3d (localDPoint3d.X, localDPoint3d.Y, localDPoint3d.Z);
		}

		static void SetPoint3dDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, ref DPoint3d value)
		{
			// The incoming ref value is rebuilt component by component before it is assigned to
			// UserPoint.
			DPoint3d localDPoint3d = new DPoint3d (value.X, value.Y, value.Z);
			(instanceData as Pnt2dToLinElemPositionRule).UserPoint = localDPoint3d;
		}

		static LWIsNullReturnValue IsStringNull (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propertyValue)
		{
			// propertyData is not checked because SegmentTag is the only string property. A null
			// tag is reported as yes, and any other tag as no.
			return ((instanceData as Pnt2dToLinElemPositionRule).SegmentTag == null) ? LWIsNullReturnValue.yes : LWIsNullReturnValue.no;
		}

		static string GetStringDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
		{ return (((PropertyIndex) propertyData) == PropertyIndex.SegmentTag) && ((instanceData as Pnt2dToLinElemPositionRule).SegmentTag != null) ? (instanceData as Pnt2dToLinElemPositionRule).SegmentTag.ToString () : null; }
		static void SetStringDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, string value)
		{
			// A null or empty string is ignored, so it leaves the current tag in place rather than
			// clearing it. Any other string is parsed with GeometryTag.FromString.
			if ((((PropertyIndex) propertyData) == PropertyIndex.SegmentTag) && (value != null) && (value.Length > 0))
				(instanceData as Pnt2dToLinElemPositionRule).SegmentTag = GeometryTag.FromString (value);
		}
	}
}
