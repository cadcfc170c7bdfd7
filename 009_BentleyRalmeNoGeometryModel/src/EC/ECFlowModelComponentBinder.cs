/*
 * Registers the FlowModelComponent lightweight EC class. The Class getter builds it with the class
 * from ECClassBinder<ECGeometricComponentBinder> as parent and FlowModelComponent.Create as
 * factory, then caches it in m_class.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;

namespace Bentley.RalmeNo.GeometryModel.EC
{	
	public class ECFlowModelComponentBinder
	{
        private static ModelLightweightClass m_class;        
        private const string CLASS_FlowModelComponent = "FlowModelComponent";
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built only on first access, and the graphic and 3d attributes are
                // set on it then. Later calls return the cached object.
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<FlowModelComponent>(CLASS_FlowModelComponent,
                                ECClassBinder<ECGeometricComponentBinder>.Class, new System.Func<FlowModelComponent>(FlowModelComponent.Create));
                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    ECHelpers.SetClassIsClass3dAttribute(m_class);
                }

                return m_class;
            }
        }
	}
}
