/*
 * Registers superelevation sections as a kind of object that can be featurized. FeaturizeEntity
 * handles only unnamed SuperElevationSectionNamedEntity objects: it fetches or creates the
 * geometric model and reserves the next name for the prefix in the model's superelevation section
 * set. It then creates a featurized copy in the plan space with the feature factory and persists
 * it. It returns true only when it did so, and false for named sections, other types or a null
 * model.
 */
using Bentley.RalmeNo.GeometryModel.Rail;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using System;
using System.Collections;
using System.Collections.Generic;
using Tc = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using SCM = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.GeometryModel.SuperElevation;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
	#region SuperElevationObjectSettingsProvider

    public class SuperElevationObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "SuperelevationFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings()
            {
            return SuperElevationObjectSettings.Create();
            }

        /// <summary>
        /// The fixed Name ("SuperElevation") and the key passed to the localizer ("Superelevation")
        /// differ in letter case, so code that matches on Name must use the spelling returned here.
        /// </summary>
        public override string Name
            {
            get { return "SuperElevation"; }
            }

        public override string DisplayName
            {
            get { return StringLocalizer.Instance.GetLocalizedString("Superelevation"); }
            }

        public override string Description
            {
            get { return "Describes a super elevation object."; }
            }

        public override string XmlName
            {
            get { return m_xmlName; }
            }

        public override string IconName
            {
            get { return "Civil_SuperElevation_CreateSuperFromCorridor"; }
            }

        /// <summary>
        /// Only the named superelevation section type is listed; a new list is built on each call.
        /// </summary>
        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> supportedTypes = new List<Type>();
            supportedTypes.Add(typeof(SuperElevationSectionNamedEntity));
            return supportedTypes;
            }

        public override bool FeaturizeEntity(Entity entity, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            SuperElevationSectionNamedEntity sectionEntity = entity as SuperElevationSectionNamedEntity;
            if (null != sectionEntity &&
                false == sectionEntity.IsNamed) // only unnamed super elevation section
                {
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectspace);
                if (null != geometricModel)
                    {
                    // Section names come from the superelevation section name set rather than the
                    // linear, point or surface sets the other providers use.
                    string name = geometricModel.SuperElevationSectionNamedEntitySet.GetNextAvailableName(namePrefix);

                    SuperElevationSectionNamedEntity newSuperElevationSection = geometricModel.PlanSpace.CreateFeaturizedSuperelevationSectionFromSuperelevationSection(name, sectionEntity, featureFactory);
                    objectspace.PersistChanges(newSuperElevationSection);

                    return true;
                    }
                }
            return false;
            }

        /// <summary>
        /// Category position 4, between corridor (3) and linear (7).
        /// </summary>
        public override uint CategoryOrder
            {
            get { return 4; }
            }

        public override Type DomainClass
            {
            get { return typeof(SuperElevationObjectSettings); }
            }
        }
    #endregion
    }
