/*
 * Keeps ConicSlopeEntity instances under names, building each one inside a given geometric space,
 * optionally through a feature factory.
 */
using System;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Structs;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
    public class ConicSlopeEntityNameSet : NamedEntitySetReferencing
    {
        /// <summary>
        /// Private, so instances come only from Create.
        /// </summary>
        private ConicSlopeEntityNameSet()
        {
        }
        internal static ConicSlopeEntityNameSet Create()
        {
            return new ConicSlopeEntityNameSet();
        }

        internal ConicSlopeEntity Add(String name, GeometricSpace geomSpace)
        {
            ConicSlopeEntity g = new ConicSlopeEntity(geomSpace);
            return base.Add(name, g) as ConicSlopeEntity;
        }

        internal ConicSlopeEntity Add(String name, Model.IFeatureFactory featureFactory, GeometricSpace geomSpace)
        {
            ConicSlopeEntity g = new ConicSlopeEntity(geomSpace);
            // The result is cast with as, so null is returned whenever base.Add yields something
            // other than a ConicSlopeEntity.
            Model.FeaturizedEntity fg = featureFactory.CreateFeature(g);
            return base.Add(name, fg) as ConicSlopeEntity;
        }
    }
}
