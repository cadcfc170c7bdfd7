/*
 * Builds, once, the lightweight EC class for PointEntity2d on top of
 * ECClassBinder<ECPointEntityBinder>.Class, with PointEntity2d.Create as the instance factory. It
 * then passes the class to ECHelpers.SetClassCanBeNative and adds no properties or relationship
 * delegates.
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
	public class ECPointEntity2dBinder
	{
		const string CLASS_PointEntity2d = "PointEntity2d";

		static ModelLightweightClass m_class;

		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					m_class = ModelLightweightClass.Create<PointEntity2d> (CLASS_PointEntity2d, ECClassBinder<ECPointEntityBinder>.Class, PointEntity2d.Create);

					ECHelpers.SetClassCanBeNative (m_class);
				}

				return m_class;
			}
		}
	}
}
