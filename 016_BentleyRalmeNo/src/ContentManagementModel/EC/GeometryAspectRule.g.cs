using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    public class ECGeometryAspectRuleBinder
    {
        private const string CLASS_GeometryAspectRule = "GeometryAspectRule";
        private const string PROP_GeometryAspectRule_Activate = "Activate";
        private const string PROP_DoNotAnnotate = "DoNotAnnotate";

        private enum PropertyIndex
        {
            Activate = 1,
            DoNotAnnotate = 2,
        }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<GeometryAspectRule>(CLASS_GeometryAspectRule, ECClassBinder<ECEntityBinder>.Class, GeometryAspectRule.Create);

                    // Properties
                    LightweightInt32Type lt_Int = new LightweightInt32Type(GetActivateDelegate, SetActivateDelegate);
                    LightweightProperty prop = new LightweightProperty(PROP_GeometryAspectRule_Activate, lt_Int, PropertyIndex.Activate);
                    ECPropertyPane.HideProperty(prop, true, true);
                    m_class.Add(prop);

                    // Do Not Annotate
                    LightweightBooleanType lt_Bool = new LightweightBooleanType(GetBoolDelegate, SetBoolDelegate);
                    prop = new LightweightProperty(PROP_DoNotAnnotate, lt_Bool, PropertyIndex.DoNotAnnotate);
                    ECPropertyPane.HideProperty(prop, true, true);
                    m_class.Add(prop);


                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return m_class;
            }
        }

        private static int GetActivateDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            PropertyIndex index = (PropertyIndex) propertyData;
            int value = default(int);
            if (PropertyIndex.Activate == index)
                value = (int)(instanceData as GeometryAspectRule).RuleState;

            return (int)value;
        }

        private static void SetActivateDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            PropertyIndex index = (PropertyIndex) propertyData;
            if (PropertyIndex.Activate == index)
                (instanceData as GeometryAspectRule).RuleState = (RuleState)value;
            
        }

        private static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            PropertyIndex index = (PropertyIndex) propertyData;
            bool value = default(bool);
            if (PropertyIndex.DoNotAnnotate == index)
                value = (instanceData as GeometryAspectRule).DoNotAnnotate;

            return (bool)value;
        }

        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            PropertyIndex index = (PropertyIndex) propertyData;
            if (PropertyIndex.DoNotAnnotate == index)
                (instanceData as GeometryAspectRule).DoNotAnnotate = value;
            
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder ret = null;
            
            switch (relation.RelationshipClass.Name)
            {
                case "GeometryAspectRule__GeometryAspect":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ((GeometryAspectRule)instance).GeometryAspectHolder;
                    break;
                case "FeaturizedEntity__GeometryAspectRule":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        return ((GeometryAspectRule)instance).FeaturizedEntityHolder;
                    break;
                default:
                    break;
            }
            return ret;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "GeometryAspectRule__GeometryAspect":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((GeometryAspectRule)instance).GeometryAspectHolder = holder;
                    break;
                case "FeaturizedEntity__GeometryAspectRule":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        ((GeometryAspectRule)instance).FeaturizedEntityHolder = holder;
                    break;
                default:
                    break;
            }
        }


    }
}
