/*
 * Lazily builds the abstract schema class for FilterGroupModel and attaches a pair of get/set
 * delegates that link a relationship to a holder property on a FilterGroupModel instance. Both
 * delegates switch on the relationship class name and act only when the direction is Forward.
 * FilterGroupModel__FilterGroupNameSet maps to FilterGroupNameSetHolder and
 * FilterGroupModel__FilterNameSet maps to FilterNameSetHolder. Any other name or direction gives
 * null, or leaves the instance unchanged.
 */
namespace Bentley.RalmeNo.GraphicalFiltersModel.EC
{
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.RalmeNo.Model.EC;
    using Bentley.RalmeNo.Objects;
    
    /// <summary>
    /// /// EC Wrapper for FilterGroupModelBinder class
    /// </summary>
    public class ECFilterGroupModelBinder
    {
        /// <summary> 
        /// Get ModelLightweightClass object representing this DataSet
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built on first access and cached in m_class, so the delegates are
                // attached as it is created and later calls return it as is.
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.CreateAbstract<FilterGroupModel>("FilterGroupModel", ECClassBinder<ECDataSetModelBinder>.Class);
                    
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return m_class;
            }
        }

        private static ModelLightweightClass m_class;

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;

            // The case labels must match the relationship names exactly; a name that matches no
            // case skips the switch and returns null.
            switch (relation.RelationshipClass.Name)
            {
                case "FilterGroupModel__FilterGroupNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        // The cast throws InvalidCastException if instance is not a
                        // FilterGroupModel.
                        objectHolder = ((FilterGroupModel)instance).FilterGroupNameSetHolder;
                        return objectHolder;
                    }
                    // A direction other than Forward breaks out of the switch and ends with the
                    // null holder.
                    break;
                case "FilterGroupModel__FilterNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        objectHolder = ((FilterGroupModel)instance).FilterNameSetHolder;
                        return objectHolder;
                    }
                    break;
            }
            
            return objectHolder;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "FilterGroupModel__FilterGroupNameSet":
                    // This mirrors GetObjectHolder: the holder is stored only for the Forward
                    // direction, and other directions or names are ignored.
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        ((FilterGroupModel)instance).FilterGroupNameSetHolder = holder;
                        break;
                    }
                    break;
                case "FilterGroupModel__FilterNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        ((FilterGroupModel)instance).FilterNameSetHolder = holder;
                        break;
                    }
                    break;
            }
        }
    }
}
