using Bentley.RalmeNo.Objects;

using Bentley.ECObjects.Instance;
using Bentley.GeometryNET;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Summary description for ECMeshSurfaceBySolidEntityRuleBinder.
    /// </summary>
    internal class ECMeshSurfaceBySolidEntityRuleBinder
    {
        #region Framework

        /// <summary>
		/// Name of the EC class.
		/// </summary>
		const string m_name = "MeshSurfaceBySolidEntityRule";

		/// <summary>
		/// The EC class.
		/// </summary>
		private static ModelLightweightClass m_class;

		/// <summary>
		/// Gets the class.
		/// </summary>
		/// <value>The class.</value>
		public static ModelLightweightClass Class
		{
			get
			{
                if (null == m_class)
                {
                    // Created once and cached as a concrete subclass of the base geometric rule.
                    // It adds no properties or relationship handlers of its own.
                    m_class = ModelLightweightClass.Create<MeshSurfaceBySolidEntityRule>(m_name, ECBaseGeometricRuleBinder.Class, MeshSurfaceBySolidEntityRule.Create);
                }
                return m_class;
			}
		}	//	Class

        #endregion Framework

    }   //  ECMeshSurfaceBySolidEntityRuleBinder

}
