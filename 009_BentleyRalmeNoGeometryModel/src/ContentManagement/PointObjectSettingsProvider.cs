/*
 * Registers 2D and 3D points as a kind of object that can be featurized. FeaturizeEntity tests the
 * entity as a 3D point first and then as a 2D point. An unnamed point gets the next name for the
 * prefix from the model's point name set and a featurized copy, made in the 3D space or the plan
 * space to match its dimension, which is then persisted. The method returns true after one such
 * copy, and false for named points and for any other type.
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
	#region  PointObjectSettingsProvider

    public class PointObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "PointFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings()
            {
            return PointObjectSettings.Create();
            }

        public override bool AllowAutoAnnotation
            {
            get { return true; }
            }

        public override string Name
            {
            get { return "Point"; }
            }

        public override string DisplayName
            {
            get { return StringLocalizer.Instance.GetLocalizedString("Point"); }
            }

        public override string Description
            {
            get { return "Describes a point object."; }
            }

        public override string XmlName
            {
            get { return m_xmlName; }
            }

        public override string IconName
            {
            get { return "Civil_Geometry_Place_Point"; }
            }

        /// <summary>
        /// Both point dimensions are listed; a new list is built on each call.
        /// </summary>
        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> supportedTypes = new List<Type>();
            supportedTypes.Add(typeof(PointEntity2d));
            supportedTypes.Add(typeof(PointEntity3d));
            return supportedTypes;
            }

        /// <summary>
        /// If the entity is an unnamed 3D point but no geometric model is obtained, control does
        /// not return at once; it falls through to the 2D test.
        /// </summary>
        public override bool FeaturizeEntity(Entity entity, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            PointEntity3d point3d = entity as PointEntity3d;
            if (null != point3d &&
                false == point3d.IsNamed) // only unnamed point entity
                {
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectspace);
                if (null != geometricModel)
                    {
                    // 3D point names come from the point name set, as 2D points do, so the two
                    // kinds share numbering.
                    string name = geometricModel.PointEntityNameSet.GetNextAvailableName(namePrefix);

                    PointEntity3d newPoint = geometricModel.ThreeDSpace.CreateFeaturizedPointEntity3dFromPointEntity3d(name, point3d, featureFactory);
                    objectspace.PersistChanges(newPoint);

                    return true;
                    }
                }

            // The 2D path mirrors the 3D one, but it creates its copy in the plan space instead of
            // the 3D space.
            PointEntity2d point2d = entity as PointEntity2d;
            if (null != point2d &&
                false == point2d.IsNamed) // only unnamed point entity
                {
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectspace);
                if (false == point2d.IsNamed)
                    {
                    string name = geometricModel.PointEntityNameSet.GetNextAvailableName(namePrefix);

                    PointEntity2d newPoint = geometricModel.PlanSpace.CreateFeaturizedPointEntity2dFromPointEntity2d(name, point2d, featureFactory);
                    objectspace.PersistChanges(newPoint);
                    return true;
                    }
                }

            return false;
            }

        /// <summary>
        /// Category position 8, between linear (7) and mesh (9).
        /// </summary>
        public override uint CategoryOrder
            {
            get { return 8; }
            }

        public override Type DomainClass
            {
            get { return typeof(PointObjectSettings); }
            }
        }
    #endregion
    }
