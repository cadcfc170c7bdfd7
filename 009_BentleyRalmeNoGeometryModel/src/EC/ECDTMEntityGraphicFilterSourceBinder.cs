/*
 * Builds the lightweight EC class "DTMEntityByGraphicFilterSource" under the DTM entity source
 * class and maps three relationships onto three object holders of DTMEntityGraphicFilterSource:
 * FilterHolder, FilterGroupHolder and RuleHolder. Class creates the class on its first read,
 * registers the setter and getter handlers, and caches the result. Each handler compares the
 * relationship name with the three known names. An unknown name or an instance of another type
 * leaves the instance unchanged on set and returns null on get.
 */
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Class to manage the ECDTMEntityGraphicFilterSourceBinder process.
	/// </summary>
	public class ECDTMEntityGraphicFilterSourceBinder
    {
        #region Framework

        #region Core functions

        /// <summary>
        /// This EC class name differs from the type name DTMEntityGraphicFilterSource, and it is
        /// the string passed to Create.
        /// </summary>
        private const string m_name = "DTMEntityByGraphicFilterSource";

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
                if (m_class == null)
                {
                    // Reading ECDTMEntitySourceBinder.Class builds the parent class first if it
                    // does not exist yet.
                    m_class = ModelLightweightClass.Create<DTMEntityGraphicFilterSource>(m_name, ECDTMEntitySourceBinder.Class,
                                                                DTMEntityGraphicFilterSource.Create);
                    var set = new Bentley.RalmeNo.Objects.SetObjectHolderDelegate(SetObjectHolderHandler);
                    var get = new Bentley.RalmeNo.Objects.GetObjectHolderDelegate(GetObjectHolderHandler);
                    // The setter is passed first and the getter second, which matches the order
                    // SetObjectHolderDelegates takes.
                    m_class.SetObjectHolderDelegates(set, get);
                }
                return m_class;
            }
        }	//	Class


        /// <summary>
        /// Sets the IObjectHolder, if applicable, in the CifEntity.
        /// </summary>
        /// <param name="instance">The instance of the class whose objectHodler has to be set.</param>
        /// <param name="relation">The IObjectHolder relation.</param>
        /// <param name="objectHolder">The IObjectHolder IPropertyHolder to be set.</param>
        private static void SetObjectHolderHandler(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder objectHolder)
        {
            // The relationship direction is not tested, so both directions of a relationship read
            // and write the same holder.
            if (relation.RelationshipClass.Name == "DTMEntityGraphicFilterSource__DTMFilter")
            {
                var dtmEntityFilterSource = instance as DTMEntityGraphicFilterSource;
                // The checked cast means an instance of another type is skipped rather than
                // written to.
                if (dtmEntityFilterSource != null)
                {
                    dtmEntityFilterSource.FilterHolder = objectHolder;
                }
            }
            // The relationship names are distinct, so at most one of these three independent
            // checks matches.
            if (relation.RelationshipClass.Name == "DTMEntityGraphicFilterSource__DTMFilterGroup")
            {
                var dtmEntityFilterSource = instance as DTMEntityGraphicFilterSource;
                if (dtmEntityFilterSource != null)
                {
                    dtmEntityFilterSource.FilterGroupHolder = objectHolder;
                }
            }
            if (relation.RelationshipClass.Name == "DTMEntityGraphicFilterSource__DTMEntityByElementsRule")
            {
                var dtmEntityFilterSource = instance as DTMEntityGraphicFilterSource;
                if (dtmEntityFilterSource != null)
                {
                    dtmEntityFilterSource.RuleHolder = objectHolder;
                }
            }
        }	//	SetObjectHolderHandler


        /// <summary>
        /// Gets the IObjectHolder, if applicable, in the CifEntity.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The IObjectHolder relation.</param>
        /// <returns>The object holder.</returns>
		private static IObjectHolder GetObjectHolderHandler(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
        {
            // The getter mirrors the setter: each relationship name returns the holder that
            // SetObjectHolderHandler stores for it.
            if (relation.RelationshipClass.Name == "DTMEntityGraphicFilterSource__DTMFilter")
            {
                var dtmEntityFilterSource = instance as DTMEntityGraphicFilterSource;
                if (dtmEntityFilterSource != null)
                {
                    return dtmEntityFilterSource.FilterHolder;
                }
            }
            if (relation.RelationshipClass.Name == "DTMEntityGraphicFilterSource__DTMFilterGroup")
            {
                var dtmEntityFilterSource = instance as DTMEntityGraphicFilterSource;
                if (dtmEntityFilterSource != null)
                {
                    return dtmEntityFilterSource.FilterGroupHolder;
                }
            }
            if (relation.RelationshipClass.Name == "DTMEntityGraphicFilterSource__DTMEntityByElementsRule")
            {
                var dtmEntityFilterSource = instance as DTMEntityGraphicFilterSource;
                if (dtmEntityFilterSource != null)
                {
                    return dtmEntityFilterSource.RuleHolder;
                }
            }
            // Returned for unknown relationship names and for instances that are not
            // DTMEntityGraphicFilterSource.
            return null;
        }	//	GetObjectHolderHandler

        #endregion Core functions

        #endregion Framework

    }   //  ECDTMEntityGraphicFilterSourceBinder

}
