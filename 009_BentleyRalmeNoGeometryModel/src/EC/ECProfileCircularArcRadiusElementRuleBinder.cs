using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Summary description for ECProfileCircularArcRadiusElementRuleBinder.
    /// </summary>
    public class ECProfileCircularArcRadiusElementRuleBinder
	{
        #region Framework

        #region Core functions

        /// <summary>
		/// Name of the EC class.
		/// </summary>
		const string m_name = "ProfileCircularArcRadiusElementRule";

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
                    // Created once and cached. It derives from the base profile curve rule class
                    // and adds nothing of its own.
                    m_class = ModelLightweightClass.Create<ProfileCircularArcRadiusElementRule>(m_name, ECProfileCurveBaseRuleBinder.Class, ProfileCircularArcRadiusElementRule.Create);
                }
                return m_class;
			}
		}	//	Class

        #endregion Core functions

        #endregion Framework

    }   //  ECProfileCircularArcRadiusElementRuleBinder

}
