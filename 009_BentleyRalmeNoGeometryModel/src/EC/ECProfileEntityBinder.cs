/*
 * Builds and caches the lightweight EC class "ProfileEntity" on top of the 2d linear entity class,
 * marks it as able to be native, and attaches holder delegates for two rule relationships. Each
 * delegate matches the relationship name to one holder field on the ProfileEntity object, with no
 * direction check.
 */
using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.EC.Profiles;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECProfileEntityBinder
    {
        private const String CLASS_ProfileEntity = "ProfileEntity";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent class comes from the generic ECClassBinder for the 2d linear
                    // entity binder, with ProfileEntity.Create as the creation delegate.
                    m_class = ModelLightweightClass.Create<ProfileEntity>(CLASS_ProfileEntity, ECClassBinder<ECLinearEntity2dBinder>.Class,
                                                  ProfileEntity.Create);

                    ECHelpers.SetClassCanBeNative(m_class); 

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder); 
                    
                }

                return m_class;
            }
        }

        #region ECO Specific Methods
        /// <summary>
        /// Both directions of either relationship return the same holder; an unknown name returns
        /// null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;

            switch (relation.RelationshipClass.Name)
            {

                case "Active3dByPlanProfileRule__ProfileEntity":
                    {
                        return (instance as ProfileEntity).Active3dByPlanProfileRuleHolder;
                    }

                case "ComplexLinElemToLinearEntity2dRuleEntry__ProfileEntity":
                    {
                        return (instance as ProfileEntity).ComplexLinElemToLinearEntity2dRuleEntryHolder;
                    }

            }

            return holder;
        }

        /// <summary>
        /// Unmatched relationship names leave the object unchanged.
        /// </summary>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "Active3dByPlanProfileRule__ProfileEntity":
                    {
                        (instance as ProfileEntity).Active3dByPlanProfileRuleHolder = holder;
                        break;
                    }

                case "ComplexLinElemToLinearEntity2dRuleEntry__ProfileEntity":
                {
                    (instance as ProfileEntity).ComplexLinElemToLinearEntity2dRuleEntryHolder = holder;
                    break;
                }
                
            }
        }
        #endregion   
    }
}
