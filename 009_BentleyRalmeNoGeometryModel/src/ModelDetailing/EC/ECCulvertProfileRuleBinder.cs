/*
 * Registers the CulvertProfileRule lightweight EC class the first time Class is read. It is
 * parented on ECBaseGeometricRuleBinder's class and created through CulvertProfileRule.Create. It
 * adds no properties or delegates, and the cached object in m_class is what
 * SchemaFactory.AddDomainClasses adds to the schema.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry.Path.EC;
using Bentley.Civil;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Geometry.LinearReferencing;
using Bentley.RalmeNo.Geometry.Path;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
    [SuppressMessage("Microsoft.Performance", "CA1812", Justification = "Instantiated using reflection dynamically.")]
    internal class ECCulvertProfileRuleBinder
    {

        private static ModelLightweightClass m_class;
        private const string CLASS_CulvertProfileRule = "CulvertProfileRule";

        #region public class definition

        public static ModelLightweightClass Class
        {
            get
            {
                // Later reads skip this block and return the same cached object.
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<CulvertProfileRule>(CLASS_CulvertProfileRule, ECBaseGeometricRuleBinder.Class, new System.Func<CulvertProfileRule>(CulvertProfileRule.Create));
                }

                return m_class;
            }
        }
        #endregion public class definition
    }
}
