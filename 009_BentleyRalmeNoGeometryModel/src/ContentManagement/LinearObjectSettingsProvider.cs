/*
 * Registers plain linear geometry as a kind of object that can be featurized, with its own
 * settings type, texts, icon and category position 7. It accepts the same entity types as the
 * alignment provider and featurizes them through that provider's shared method.
 */
using Tc = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
	#region  LinearObjectSettingsProvider

    public class LinearObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "LinearFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings()
            {
            return LinearObjectSettings.Create();
            }

        /// <summary>
        /// Auto annotation is turned on here, as it is for alignments and points; the corridor,
        /// mesh, superelevation and terrain providers here do not override it.
        /// </summary>
        public override bool AllowAutoAnnotation
            {
            get { return true; }
            }

        public override string Name
            {
            get { return "Linear"; }
            }

        public override string DisplayName
            {
            get { return StringLocalizer.Instance.GetLocalizedString("Linear"); }
            }

        public override string Description
            {
            get { return "Describes a linear object."; }
            }

        public override string XmlName
            {
            get { return m_xmlName; }
            }

        public override string IconName
            {
            get { return "Civil_Geometry_GeometryAspect_Linear"; }
            }

        /// <summary>
        /// These are the same three types AlignmentObjectSettingsProvider lists, so both providers
        /// accept the same entities.
        /// </summary>
        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> supportedTypes = new List<Type>();
            supportedTypes.Add(typeof(LinearEntity));
            supportedTypes.Add(typeof(ProfileEntity));
            supportedTypes.Add(typeof(LinearEntity3d));
            return supportedTypes;
            }

        /// <summary>
        /// Calls AlignmentObjectSettingsProvider.FeaturizeLinearEntity unchanged, so naming, the
        /// profile pass and the return value match alignments exactly. Any change to that method
        /// affects both providers.
        /// </summary>
        public override bool FeaturizeEntity(Model.Entity entity, string namePrefix, Model.IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            return AlignmentObjectSettingsProvider.FeaturizeLinearEntity(entity, namePrefix, featureFactory, objectspace);
            }

        public override uint CategoryOrder
            {
            get { return 7; }
            }

        public override Type DomainClass
            {
            get { return typeof(LinearObjectSettings); }
            }
        }
    #endregion
    }
