using Bentley.RalmeNo.Objects;

using Bentley.ECObjects.Instance;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Summary description for ECProfileCircularArcThroughPointsRadiusRuleBinder.
    /// </summary>
    public class ECProfileCircularArcThroughPointsRadiusRuleBinder
	{
        #region Framework

        #region Core functions

        /// <summary>
        /// PROP_ProfileCircularArcThroughPointsRadiusRule_SolutionSelection
        /// </summary>
        private const string PROP_ProfileCircularArcThroughPointsRadiusRule_SolutionSelection = "SolutionSelection";

        /// <summary>
		/// Name of the EC class.
		/// </summary>
		const string m_name = "ProfileCircularArcThroughPointsRadiusRule";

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
                    // Created once and cached. It derives from the two-point profile curve rule
                    // class and adds the SolutionSelection option property.
                    m_class = ModelLightweightClass.Create<ProfileCircularArcThroughPointsRadiusRule>(m_name, ECProfileCurve2ThroughPointsRuleBinder.Class, ProfileCircularArcThroughPointsRadiusRule.Create);
                    var get = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                    var set = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                    var optionType = new LightweightOptionType(get, set);
                    // PropertyIndex.SolutionSelection is passed back to both option delegates as
                    // propertyData.
                    var prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_ProfileCircularArcThroughPointsRadiusRule_SolutionSelection, optionType, PropertyIndex.SolutionSelection);
                    m_class.Add(prop);
                }
				return m_class;
			}
		}	//	Class

        /// <summary>
        /// Gets the option delegate.
        /// </summary>
        /// <param name="optionEntryHandle">The option entry handle.</param>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">The array index.</param>
        /// <param name="propValue">The prop value.</param>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
		{
            // An out parameter must be assigned on every path, so unknown indexes set the handle
            // to null.
            switch ((int)propertyData)
			{
				case (int)PropertyIndex.SolutionSelection:
					{
                        var profileCircularArcThroughPointsRadiusRule = instanceData as ProfileCircularArcThroughPointsRadiusRule;
                        var optionEntry = profileCircularArcThroughPointsRadiusRule.SolutionSelect;
						optionEntryHandle = optionEntry.OptionEntryHandle;
					}
					break;
				default:
					optionEntryHandle = null;
					break;
			}
		}	//	GetOptionDelegate


        /// <summary>
        /// Sets the option delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">The array index.</param>
        /// <param name="propValue">The prop value.</param>
        /// <param name="value">The value.</param>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
		{
			switch ((int)propertyData)
			{
				case (int)PropertyIndex.SolutionSelection:
					{
                        var profileCircularArcThroughPointsRadiusRule = instanceData as ProfileCircularArcThroughPointsRadiusRule;
                        // The incoming handle is wrapped in a new OptionEntry typed by the base
                        // rule's SolutionSelection enumeration. The rule's own SolutionSelect
                        // value is not modified in place.
                        profileCircularArcThroughPointsRadiusRule.SolutionSelect = new OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>(value);
					}
                    break;
            }
        }	//	SetOptionDelegate

        /// <summary>
        /// Internal data
        /// </summary>
        private enum PropertyIndex
        {
            /// <summary>
            /// These values are stored with the property when it is registered. Renumbering them
            /// changes which case the delegates take.
            /// </summary>
            SolutionSelection = 1,
        }

        #endregion Core functions

        #endregion Framework

    }   //  ECProfileCircularArcThroughPointsRadiusRuleBinder

}
