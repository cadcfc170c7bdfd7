/*
 * Registers alignments as a kind of object that can be featurized. It supplies the settings type,
 * display texts, icon, category order and the entity types it accepts, and it turns unnamed plan,
 * 3D and profile geometry into named, featurized entities. FeaturizeEntity hands off to the static
 * FeaturizeLinearEntity, which LinearObjectSettingsProvider also calls, so both providers share
 * one featurization path. Each new entity takes a name from a name set for the caller's prefix and
 * is created by its owning space with the feature factory. It is then persisted through the object
 * space before the method reports a change.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Tc = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
	#region  AlignmentObjectSettingsProvider

    public class AlignmentObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "AlignmentFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings()
            {
            return AlignmentObjectSettings.Create();
            }

        public override bool AllowAutoAnnotation
            {
            get { return true; }
            }

        public override string Name
            {
            get { return "Alignment"; }
            }

        public override string DisplayName
            {
            get { return StringLocalizer.Instance.GetLocalizedString("Alignment"); }
            }

        public override string Description
            {
            get { return "Describes an alignment object."; }
            }

        public override string XmlName
            {
            get { return m_xmlName; }
            }

        public override string IconName
            {
            get { return "Civil_Geometry_Line_Between_Points"; }
            }

        /// <summary>
        /// A new list is built on every call, so a caller can change the returned list without
        /// affecting later calls.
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
        /// Category position 1, the lowest among the providers here (terrain 2, corridor 3,
        /// superelevation 4, linear 7, point 8, mesh 9).
        /// </summary>
        public override uint CategoryOrder
            {
            get { return 1; }
            }

        public override Type DomainClass
            {
            get { return typeof(AlignmentObjectSettings); }
            }

        public override bool FeaturizeEntity(Model.Entity entity, string namePrefix, Model.IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            return FeaturizeLinearEntity(entity, namePrefix, featureFactory, objectspace);
            }

        /// <summary>
        /// Returns true when at least one entity was created and persisted, and false otherwise.
        /// The geometric model is fetched or created first, and nothing is done if that yields
        /// null. Types are tested in the order plan linear, 3D linear, profile, and an entity
        /// matching an earlier test is handled only by that branch. Entities that already have a
        /// name are not copied.
        /// </summary>
        internal static bool FeaturizeLinearEntity(Model.Entity entity, string namePrefix, Model.IFeatureFactory featureFactory, IObjectSpace objectSpace)
            {
            GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectSpace);
            if (null == geometricModel)
                return false;

            if (entity is LinearEntity2dInPlan) // includes Linear lines, arc....
                {
                // Records whether the alignment or any of its profiles was featurized. The profile
                // pass runs even when the alignment was already named, so a named alignment with
                // unnamed profiles still returns true.
                bool hasModifiedObject = false;

                LinearEntity2dInPlan linear2d = entity as LinearEntity2dInPlan;
                if (linear2d.IsNamed == false)
                    {
                    // The name for a plan alignment comes from the model's linear name set, the
                    // same set the 3D branch below draws from.
                    string name = geometricModel.LinearEntityNameSet.GetNextAvailableName(namePrefix);

                    LinearEntity2d newLinear = geometricModel.PlanSpace.CreateFeaturizedLinearEntity2dFromLinearEntity2d(name, linear2d, featureFactory);
                    objectSpace.PersistChanges(newLinear);

                    hasModifiedObject = true;
                    }

                // Profile must be created after the alignment
                if (null != linear2d.LongSectionSpace && null != linear2d.LongSectionSpace.ProfileEntityNameSet)
                    {
                    foreach (ProfileEntity profileEntity in linear2d.LongSectionSpace.ProfileEntityNameSet)
                        {
                        if (null == profileEntity.ObjectSettings && // featurize only non-featurized
                            false == profileEntity.IsNamed) // only unnamed profile entity
                            {
                            // Profile names come from the name set of this alignment's own
                            // long-section space, not from the model-wide linear set used for the
                            // alignment.
                            string name = linear2d.LongSectionSpace.ProfileEntityNameSet.GetNextAvailableName(namePrefix);

                            ProfileEntity newProfile = linear2d.LongSectionSpace.CreateNamedProfileEntityFromProfileEntity(name, profileEntity, featureFactory);
                            objectSpace.PersistChanges(newProfile);

                            hasModifiedObject = true;
                            }
                        }
                    }

                // For example, a named alignment with no unnamed, unfeaturized profiles returns
                // false here.
                return hasModifiedObject;
                }
            else if (entity is LinearEntity3d)
                {
                LinearEntity3d linear3d = entity as LinearEntity3d;
                if (linear3d.IsNamed == false)
                    {
                    string name = geometricModel.LinearEntityNameSet.GetNextAvailableName(namePrefix);

                    LinearEntity3d newLinear = geometricModel.ThreeDSpace.CreateFeaturizedLinearEntity3dFromLinearEntity3d(name, linear3d, true, featureFactory);
                    objectSpace.PersistChanges(newLinear);

                    // A 3D entity that is already named falls through to the final false.
                    return true;
                    }
                }
            else if (entity is ProfileEntity)
                {
                ProfileEntity profile = entity as ProfileEntity;
                if (profile.IsNamed == false)
                    {
                    // Both the name and the new profile come from the long-section space the
                    // profile belongs to, as in the profile pass of the plan branch.
                    string name = (profile.GeometricSpace as LongSectionSpace).ProfileEntityNameSet.GetNextAvailableName(namePrefix);

                    ProfileEntity newProfile = (profile.GeometricSpace as LongSectionSpace).CreateNamedProfileEntityFromProfileEntity(name, profile, featureFactory);
                    objectSpace.PersistChanges(newProfile);

                    return true;
                    }
                }
            return false;
            }
        }
    #endregion
    }
