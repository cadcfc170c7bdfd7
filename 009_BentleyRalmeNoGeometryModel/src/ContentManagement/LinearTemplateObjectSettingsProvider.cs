/*
 * Registers the Linear Template object type and turns corridors into named linear template
 * features. GetSupportedEntityTypes names Corridor, and IsSupportedEntity narrows that to
 * corridors that carry an ApplyTemplateRule. FeaturizeEntity repeats that check and also skips
 * corridors that are already named. It then takes a name from the geometric model and has
 * ThreeDSpace build a new featurized corridor from the original. The new corridor is the object
 * that gets persisted.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Rules;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Runtime.CompilerServices;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    public class LinearTemplateObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "LinearTemplateFeatureDefinition";
        
        public override ApplicationObjectSettings CreateApplicationObjectSettings ()
            {
            return LinearTemplateObjectSettings.Create ();
            }

        public override string Name
            {
            get
                {
                return "LinearTemplate";
                }
            }

        public override string DisplayName
            {
            get
                {
                return StringLocalizer.Instance.GetLocalizedString("LinearTemplate");
                }
            }

        public override string Description
            {
            get
                {
                return "Describes a Linear Template object.";
                }
            }

        public override string XmlName 
            {
            get 
                {
                return m_xmlName;
                }
            }

        public override string IconName
            {
            get
                {
                return "Civil_Settings_LinearTemplateDesignStageSetting";
                }
            }

        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> entities = new List<Type>( );
            entities.Add(typeof(Corridor));
            return entities;
            }

        /// <summary>
        /// Returns true only for a non-null Corridor whose ApplyTemplateRule is set; null, other
        /// entity types and corridors without a rule give false.
        /// </summary>
        public override bool IsSupportedEntity(Entity entity, ObjectSettings objectSettings)
            {
            if (entity != null)
                {
                Corridor corridor = entity as Corridor;
                if (corridor != null)
                    {
                    return corridor.ApplyTemplateRule != null;
                    }
                return false;
                }
            return false;
            }

        public override bool FeaturizeEntity (Entity entity, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            Corridor corridor = entity as Corridor;

            // A non-corridor, a corridor without a template rule or an already named corridor
            // falls through to return false with nothing created.
            if (corridor != null && corridor.ApplyTemplateRule != null && !corridor.IsNamed)
                {
                // Creates the geometric model in the object space when none exists yet; if null
                // still comes back, the method returns false.
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectspace);

                if (geometricModel != null)
                    {
                    // The name comes from the geometric component name set for the given prefix,
                    // the same set the surface template provider draws from.
                    string featureName = geometricModel.GeometricComponentNameSet.GetNextAvailableName(namePrefix);
                    Corridor featurizedCorridor = geometricModel.ThreeDSpace.CreateFeaturizedCorridorFromCorridor(featureName, corridor, featureFactory);
                    // Persists the newly created corridor; the source corridor is not passed to
                    // PersistChanges here.
                    objectspace.PersistChanges(featurizedCorridor);
                    return true;
                    }
                }

            return false;
            }

        public override uint CategoryOrder
            {
            get
                {
                // Order 5 is the lowest among the object settings providers in these files.
                return 5;
                }
            }

        public override Type DomainClass
            {
            get
                {
                return typeof(LinearTemplateObjectSettings);
                }
            }
        }
    }
