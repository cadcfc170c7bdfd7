#pragma warning disable 0419



using Bentley.Logging;

using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	/************************************************************
	 * It was not intended to manage any property in the various sub-classes.
	 * Instead for evry sub-class, it was intended to create a EC class with properties
	 * specific of the sub-class and managed by the binding
	 * Exemple
	 * <ECClass typeName="DimensionFrom3PointsDistanceRule"
	 *          displayLabel="Element From 3 Points Distance Rule PI Based"
	 *          description="Dimension From 3 Points Distance Rule PI Based"
	 * >
	 *  <BaseClass>Pnt2dElementPosition3PointsRule</BaseClass>
	 *  <ECProperty propertyName="DimensionDirectionValue" typeName="double"/>
	 *  <ECProperty propertyName="DimensionDirectionType" typeName="int"/>
	 * </ECClass>
	 **************************************************************/
	public class ECPnt2dToPnt2dDirectionDistanceRuleBinder
	{
		/// <summary>
		/// Adds no properties of its own; the class only inherits those of the base horizontal rule
		/// class.
		/// </summary>
		const string CLASS_Pnt2dToPnt2dDirectionDistanceRule = "Pnt2dToPnt2dDirectionDistanceRule";
		const string PROP_Pnt2dToPnt2dDirectionDistance_DistanceValue = "DistanceValue";
		const string PROP_Pnt2dToPnt2dDirectionDistance_DirectionValue = "DirectionValue";

		/// <summary>
		/// Not referenced by the class below, which registers no properties.
		/// </summary>
		enum PropertyIndex
		{
			DirectionValue = 1,
			DistanceValue,
		};

		static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				// Created once on first access with no extra properties, then cached.
				if (m_class == null)
					m_class = ModelLightweightClass.Create<Pnt2dToPnt2dDirectionDistanceRule> (CLASS_Pnt2dToPnt2dDirectionDistanceRule, ECBasePnt2dHorizontalRuleBinder.Class, Pnt2dToPnt2dDirectionDistanceRule.Create);

				return m_class;
			}
		}
	}
}
