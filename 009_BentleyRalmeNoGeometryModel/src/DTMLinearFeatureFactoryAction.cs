using System;
using System.Collections.Generic;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Formatting;
using Bentley.EC.Persistence.Query;
using System.ComponentModel;
using Bentley.RalmeNo.FormattableQuantity;
using Bentley.RalmeNo.GraphicalFilters;
using Bentley.RalmeNo.GraphicalFilters.ComplexConstructions;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Describes one feature to be created: the action, the feature type and name, and its
    /// vertices. By default it adds a linear feature of type Breakline.
    /// </summary>
    internal class DTMLinearFeatureFactoryAction
        {
        #region Action Enum
        public enum Action { AddPoint, AddPointGroup, AddLinearFeature };
        #endregion

        private Action m_action = Action.AddLinearFeature;
        /// <summary>
        /// Linear Feature factory Action, currently only accepts AddLinearFeature
        /// </summary>
        public Action
        FactoryAction
            {
            get { return m_action; }
            set { m_action = value; }
            }

        private DTMFeatureId m_featureId;
        /// <summary>
        /// Linear Feature factory id, unuse in this version, unneeded if the Action is add linear feature
        /// </summary>
        public DTMFeatureId
        FeatureID
            {
            get { return m_featureId; }
            set { m_featureId = value; }
            }

        private DTMFeatureType m_featureType = DTMFeatureType.Breakline;
        /// <summary>
        /// DTM feature type
        /// </summary>
        public DTMFeatureType
        FeatureType
            {
            get { return m_featureType; }
            set { m_featureType = value; }
            }
        private String m_featureName = String.Empty;

        /// <summary>
        /// The name of the linear features
        /// </summary>
        public String
        FeatureName
            {
            get { return m_featureName; }
            set { m_featureName = value; } 
            }
        private String m_geometryAspectName = String.Empty;

        /// <summary>
        /// The name of the geometry aspect
        /// </summary>
        public String
        GeometryAspectName
            {
            get { return m_geometryAspectName; }
            set { m_geometryAspectName = value; }
            }

        private String m_description = String.Empty;
        /// <summary>
        /// Feature description
        /// </summary>
        public String Description
            {
            get { return m_description; }
            set { m_description = value; }
            }

        /// <summary>
        /// The list is created once and exposed only through a getter, so callers fill it in place
        /// and cannot replace it.
        /// </summary>
        private List<DPoint3d> m_pointList = new List<DPoint3d>();

        /// <summary>
        /// The linear features vertices
        /// </summary>
        public List<DPoint3d> Points
            {
            get { return m_pointList; }
            }
        }
}
