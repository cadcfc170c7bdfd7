/*
 * Builds and caches the lightweight class description for the rule that projects a 3D linear
 * entity along a slope. Its parent is the general geometric rule class from
 * ECBaseGeometricRuleBinder.Class, not the LinEnt3d rule class, and its instance factory is the
 * rule's Create. Two option properties, StartDistanceMethod and EndDistanceMethod, share one
 * option type, and both store DistanceDefinitionMethod values. The accessor delegates switch on
 * the boxed PropertyIndex and are public here, unlike in the other binders.
 */
using ECRuledSurfaceByProjectingLinEnt3dSlopeRule = Bentley.RalmeNo.GeometryModel.RuledSurfaceByProjectingLinEnt3dSlopeRule;
using Bentley.RalmeNo.Objects;
using ModelLightweightClass = Bentley.RalmeNo.Objects.ModelLightweightClass;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public static class ECRuledSurfaceByProjectingLinEnt3dSlopeRuleBinder
    {
        const string CLASS_RuledSurfaceByProjectingLinEnt3dSlopeRule = "RuledSurfaceByProjectingLinEnt3dSlopeRule";
        const string PROP_RuledSurfaceByProjectingLinEnt3dSlopeRule_StartDistanceMethod = "StartDistanceMethod";
        const string PROP_RuledSurfaceByProjectingLinEnt3dSlopeRule_EndDistanceMethod = "EndDistanceMethod";

        enum PropertyIndex
        {
            StartDistanceMethod,
            EndDistanceMethod,
        }

        /// <summary>
        /// Without a modifier this field is private; it is set on the first read of Class and
        /// returned on every later read.
        /// </summary>
        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent is ECBaseGeometricRuleBinder.Class, so this class inherits the
                    // geometric rule properties rather than the LinEnt3d rule properties.
                    m_class = ModelLightweightClass.Create<ECRuledSurfaceByProjectingLinEnt3dSlopeRule>(
                        CLASS_RuledSurfaceByProjectingLinEnt3dSlopeRule, ECBaseGeometricRuleBinder.Class,
                        ECRuledSurfaceByProjectingLinEnt3dSlopeRule.Create);

                    // The start and end properties share this one type, so the property data
                    // passed in is what tells the delegates which member to use.
                    var optionEntryType = new Bentley.RalmeNo.Objects.LightweightOptionType(GetOptionDelegate, SetOptionDelegate);

                    var startOptionProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_RuledSurfaceByProjectingLinEnt3dSlopeRule_StartDistanceMethod, optionEntryType, PropertyIndex.StartDistanceMethod);
                    m_class.Add(startOptionProperty);

                    var endOptionProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_RuledSurfaceByProjectingLinEnt3dSlopeRule_EndDistanceMethod, optionEntryType, PropertyIndex.EndDistanceMethod);
                    m_class.Add(endOptionProperty);
                }

                return m_class;
            }
        }


        /// <summary>
        /// Returns the handle of the start or end entry. There is no null check and no catch here,
        /// unlike the getter in the slope-to-terrain binder.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            switch (propertyData)
            {
                case PropertyIndex.StartDistanceMethod:
                    {
                        var Option = (instanceData as ECRuledSurfaceByProjectingLinEnt3dSlopeRule).StartDistanceMethod;
                        optionEntryHandle = Option.OptionEntryHandle;
                        break;
                    }

                case PropertyIndex.EndDistanceMethod:
                    {
                        var Option = (instanceData as ECRuledSurfaceByProjectingLinEnt3dSlopeRule).EndDistanceMethod;
                        optionEntryHandle = Option.OptionEntryHandle;
                        break;
                    }

                // Any other index leaves the handle null.
                default:
                    {
                        optionEntryHandle = null;
                        break;
                    }
            }
        }

        /// <summary>
        /// Both members receive a new OptionEntry of DistanceDefinitionMethod built from the
        /// handle, replacing the previous entry.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
        {
            // Indexes other than the start and end distance methods are ignored, and nothing is
            // written.
            switch (propertyData)
            {
                case PropertyIndex.StartDistanceMethod:
                    (instanceData as ECRuledSurfaceByProjectingLinEnt3dSlopeRule).StartDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(value);
                    break;

                case PropertyIndex.EndDistanceMethod:
                    (instanceData as ECRuledSurfaceByProjectingLinEnt3dSlopeRule).EndDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(value);
                    break;
            }
        }
    }
}
