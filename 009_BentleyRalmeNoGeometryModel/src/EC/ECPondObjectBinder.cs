/*
 * Registers the PondObject lightweight EC class once and marks it with the graphic attribute
 * before caching it in m_class. It is parented on the class from
 * ECClassBinder<ECGeometricComponentBinder>, gets an extra false argument to Create, and uses
 * PondObject.Create as factory.
 */
using System;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	public class ECPondObjectBinder
	{
        private static ModelLightweightClass m_class;
        private const string CLASS_PondObject = "PondObject";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<PondObject>(CLASS_PondObject, ECClassBinder<ECGeometricComponentBinder>.Class, false, new System.Func<PondObject>(PondObject.Create));

                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                }

                return m_class;
            }
        }

	}
}
