/*
 * Registers the lightweight EC class "AttachedLongSectionSpace" as a child of the
 * long-section-space class and maps one relationship onto the instance's LongSectionHolder. The
 * Class property builds the class on first read and caches it. GetObjectHolder and SetObjectHolder
 * are then called with an instance and a directed relationship, and both ignore every relationship
 * except "AttachedSectionSpace__SectionSpace".
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;


namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Class to manage the ECAttachedLongSectionSpaceBinder process.
	/// </summary>
	public class ECAttachedLongSectionSpaceBinder
    {
        #region Framework

        /// <summary>
        /// Name under which the EC class is created.
        /// </summary>
        private const string m_name = "AttachedLongSectionSpace";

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
                    // Reading ECLongSectionSpaceBinder.Class here builds the parent class first if
                    // it does not exist yet.
                    m_class = ModelLightweightClass.Create<AttachedLongSectionSpace>(m_name, ECLongSectionSpaceBinder.Class, AttachedLongSectionSpace.Create);
					// The handlers are attached inside the null check, so they are registered
					// once, together with the class.
					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
				}
				return m_class;
			}
		}	//	Class

        /// <summary>
        /// static object holder
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        /// <returns>ObjectHolder</returns>
        private static IObjectHolder GetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;

            // Any other relationship name returns null, so this class exposes no holder for it.
            if (relation.RelationshipClass.Name == "AttachedSectionSpace__SectionSpace")
            {
                var attachedLongSectionSpace = instance as AttachedLongSectionSpace;
                objectHolder = attachedLongSectionSpace.LongSectionHolder;
            }
            return objectHolder;
        }	//	GetObjectHolder

        private static void SetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "AttachedSectionSpace__SectionSpace")
            {
                var attachedLongSectionSpace = instance as AttachedLongSectionSpace;
                // The holder is stored only for the matching relationship; any other relationship
                // leaves the instance unchanged.
                attachedLongSectionSpace.LongSectionHolder = holder;
            }
        }	//	SetObjectHolder

        #endregion Framework
    }   //  ECAttachedLongSectionSpaceBinder

}
