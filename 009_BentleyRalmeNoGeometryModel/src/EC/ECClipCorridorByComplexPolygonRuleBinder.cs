/*
 * Builds the lightweight class for ClipCorridorByComplexPolygonRule on first read and caches it.
 * Its base is the enhanced-rule class and its factory is ClipCorridorByComplexPolygonRule.Create.
 * The getter adds no properties of its own.
 */
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.Elements;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Model.ECRelationships;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Formatting.Dgn;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.EC;
using BE = Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    class ECClipCorridorByComplexPolygonRuleBinder
    {
        private const string CLASS_ClipCorridorByComplexPolygonRule = "ClipCorridorByComplexPolygonRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // This registration runs on a read that finds m_class unset. Later reads
                    // return the same object.
                    m_class = ModelLightweightClass.Create<ClipCorridorByComplexPolygonRule>(CLASS_ClipCorridorByComplexPolygonRule, ECClassBinder<ECEnhancedRuleBinder>.Class, ClipCorridorByComplexPolygonRule.Create);
                }
                return m_class;
            }
        }
    }
}
