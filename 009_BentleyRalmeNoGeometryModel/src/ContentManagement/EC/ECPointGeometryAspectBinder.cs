/*
 * Lazily builds and caches the lightweight model class for PointGeometryAspect, derived from the
 * geometric aspect class with PointGeometryAspect.Create as its factory. Unlike the linear binder,
 * it registers no holder delegates.
 */
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry.ParametricCell;

using Bentley.Exceptions;
using System.Data.SqlTypes;
using System.Data.SqlClient;


namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    public class ECPointGeometryAspectBinder
    {
        #region Class
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if ( m_class == null )
                {
                    m_class = ModelLightweightClass.Create(CLASS_PointGeometryAspect, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, PointGeometryAspect.Create);
                }
                return m_class;
            }
        }
        #endregion        
        /// <summary>
        /// Private, so only this binder uses the name.
        /// </summary>
        private const string CLASS_PointGeometryAspect = "PointGeometryAspect";
    }

}
