/*
 * Exposes FilterGroup objects as an abstract lightweight EC class. Its filter list is mapped onto
 * the forward direction of the FilterGroup__Filter relationship, so reading or setting that
 * relationship's list goes to FilterGroup.FilterList.
 */
using System.Collections;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GraphicalFiltersModel.EC
    {
    using Bentley.ECObjects.Instance;

    public class ECFilterGroupBinder
        {
        private static ModelLightweightClass      m_class;

        public  static ModelLightweightClass    Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.CreateAbstract<FilterGroup>(
                                "FilterGroup", ECClassBinder<Model.EC.ECNamedEntityEmbeddedBinder>.Class);
                        
                        // Registers the two handlers below. The setter is passed before the
                        // getter.
                        m_class.SetObjectListDelegates (SetObjectListHandler, GetObjectListHandler);
                    }

                return m_class;
                }
            }

        // Get 
        public static IList     GetObjectListHandler (object instance, DirectedRelationship relation) 
            {
            var                 fltGroup =  (FilterGroup) instance;

            // Only the forward direction of FilterGroup__Filter maps to FilterList. Any other
            // relationship, or the reverse direction, gets null.
            if ("FilterGroup__Filter" == relation.RelationshipClass.Name && RelatedInstanceDirection.Forward == relation.RelatedDirection)
                return fltGroup.FilterList;

            return null;
            }
        
        // Set 
        public static void      SetObjectListHandler (object instance, DirectedRelationship relation, IList list) 
            {
            var                 fltGroup =  (FilterGroup) instance;

            // Hands the incoming list to FilterList. Calls for other relationships or directions
            // change nothing.
            if ("FilterGroup__Filter" == relation.RelationshipClass.Name && RelatedInstanceDirection.Forward == relation.RelatedDirection)
                fltGroup.FilterList = list;
            }
        }
    }
