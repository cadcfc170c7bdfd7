using System.Collections.Generic;
using System.Linq;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Structs;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.TerrainModel;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This is a factory class to create rules which build DTMEntites from elements.
    /// </summary>
    public static class DTMEntityByElementsRuleFactory
    {
        /// <summary>
        /// Creates Rule with empty DTM via the given factory and construction parameters and initializes it with
        /// a geometry.
        /// </summary>
        /// <param name="civilModel">the civil model where the object is to be used</param>
        /// <param name="factory">factory to use for creating the target DTMEntity</param>
        /// <param name="parameters">construction parameters</param>
        /// <returns>new target rule without target DTM entity</returns>
        public static DTMEntityByElementsRule CreateRuleWithEmptyDTM( CivilModel civilModel, IDTMEntityFactory factory, DTMEntityByElementsRuleParams parameters)
        {
            // No elements are added; the caller fills the rule afterwards.
            return new DTMEntityByElementsRule(civilModel, factory, parameters);
        }

        /// <summary>
        /// Creates Rule via the given construction parameters and initializes it with
        /// a geometry.
        /// </summary>
        /// <param name="civModel">the civil model where the object is to be used</param>
        /// <param name="entities">elements to be added to the target DTM entity</param>
        /// <param name="featureType">DTM feature type for the elements mentioned in the first parameter</param>
        /// <param name="factory">factory to use for creating the target DTMEntity</param>
        /// <param name="parameters">construction parameters</param>
        /// <returns>new target rule</returns>
        public static DTMEntityByElementsRule CreateRuleFromGeometry( CivilModel civModel, IEnumerable<LinearEntity3d> entities
                        , DTMFeatureType featureType, IDTMEntityFactory factory, DTMEntityByElementsRuleParams parameters)
        {
            DTMEntityByElementsRule rule = new DTMEntityByElementsRule(civModel, factory, parameters);

            // Every element is added with the same feature type; an empty sequence yields a rule
            // with an empty terrain.
            foreach (LinearEntity3d entity in entities)
            {
                rule.Add(entity, featureType);
            }

            return rule;
        }

        /// <summary>
        /// Creates Rule via the given construction parameters and initializes it with
        /// a geometry.
        /// </summary>
        /// <param name="civModel">the civil model where the object is to be used</param>
        /// <param name="pointEntities">point entities to be added to the target DTM entity</param>
        /// <param name="factory">factory to use for creating the target DTMEntity</param>
        /// <param name="parameters">construction parameters</param>
        /// <returns>new target rule</returns>
        public static DTMEntityByElementsRule CreateRuleFromPoints(CivilModel civModel, IEnumerable<PointEntity3d> pointEntities, IDTMEntityFactory factory, DTMEntityByElementsRuleParams parameters)
        {
            DTMEntityByElementsRule rule = new DTMEntityByElementsRule(civModel, factory, parameters);
            // All points are handed over in one call rather than one at a time.
            rule.Add(pointEntities);

            return rule;
        }

        /// <summary>
        /// Creates Rule via the given construction parameters and initializes it with
        /// a DTM.
        /// </summary>
        /// <param name="civModel">the civil model where the object is to be used</param>
        /// <param name="dtm">DTM to use for target rule initialization</param>
        /// <param name="factory">factory to use for creating the target DTMEntity</param>
        /// <param name="parameters">construction parameters</param>
        /// <returns>new target rule</returns>
        public static DTMEntityByElementsRule CreateRuleFromDTM(CivilModel civModel, Bentley.TerrainModelNET.DTM dtm, IDTMEntityFactory factory, DTMEntityByElementsRuleParams parameters)
        {
            return new DTMEntityByElementsRule(civModel, dtm, factory, parameters);
        }

        /// <summary>
        /// Creates Rule via the given construction parameters and from another DTMEntity.
        /// </summary>
        /// <param name="civModel">the civil model where the object is to be used</param>
        /// <param name="dtmEntity">the DTMEntity to use as source for target rule</param>
        /// <param name="parameters">construction parameters</param>
        /// <returns>new target rule</returns>
        public static DTMEntityByElementsRule CreateRuleFromDTMEntity(CivilModel civModel, DTMEntity dtmEntity, DTMEntityByElementsRuleParams parameters)
        {
            // No factory is passed, unlike the other creation methods, so the given entity is used
            // as the source.
            return new DTMEntityByElementsRule(civModel, dtmEntity, parameters);
        }

    }

}
