/*
 * Builds and caches the lightweight EC class for DTMMeshComponent, derived from the
 * geometric-component class and created through DTMMeshComponent.Create. The class is marked with
 * the graphic and 3d class attributes and wired with object-holder delegates. Those delegates keep
 * the rule end of the DTMMeshComponent__DTMMeshByDTMEntityTemplateRule relationship in the
 * component's RuleHolder. This pairs with the rule binder, which keeps the component end in its
 * own holder.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECDTMMeshComponentBinder
    {
        static ModelLightweightClass m_class;
        const string CLASS_DTMMeshComponent = "DTMMeshComponent";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<DTMMeshComponent>(CLASS_DTMMeshComponent, ECClassBinder<ECGeometricComponentBinder>.Class, DTMMeshComponent.Create);

                    m_class.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));

                    m_class.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));

                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    ECHelpers.SetClassIsClass3dAttribute(m_class);
                }

                return m_class;
            }
        }

        #region Lightweight Delegates


        /// <summary>
        /// Unlike the rule binder's version, this does not check the direction: any direction of
        /// the matching relationship returns RuleHolder. A different relationship name, or an
        /// instance that is not a DTMMeshComponent, returns null.
        /// </summary>
        static private IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            DTMMeshComponent item = instance as DTMMeshComponent;

            if (null != item)
            {
                if (relation.RelationshipClass.Name == "DTMMeshComponent__DTMMeshByDTMEntityTemplateRule")
                {
                    return item.RuleHolder;
                }
            }

            return null;
        }

        /// <summary>
        /// Stores holder in RuleHolder for the matching relationship, whatever its direction. Any
        /// other case does nothing.
        /// </summary>
        static private void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            DTMMeshComponent item = instance as DTMMeshComponent;

            if (null != item)
            {
                if (relation.RelationshipClass.Name == "DTMMeshComponent__DTMMeshByDTMEntityTemplateRule")
                {
                    item.RuleHolder = holder;
                }
            }
        }

        #endregion
    }
}
