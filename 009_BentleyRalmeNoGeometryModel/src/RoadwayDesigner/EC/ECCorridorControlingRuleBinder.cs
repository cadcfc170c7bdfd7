/*
 * Supplies the EC class for the abstract CorridorControlingRule, with the horizontal rule binder's
 * class as its base. It adds no properties, relationships or delegates.
 */
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
        public class ECCorridorControlingRuleBinder
        {
                private const string CLASS_CorridorControlingRule = "CorridorControlingRule";
                /// <summary>
                /// Null until the first read of Class, then holds the one class object returned to
                /// every caller.
                /// </summary>
                private static ModelLightweightClass s_class;
                // ----------------------------------------------------------------------------
                //
                public static ModelLightweightClass Class
                {
                    get
                    {
                        if (s_class == null)
                        {
                            s_class = ModelLightweightClass.CreateAbstract<CorridorControlingRule>(CLASS_CorridorControlingRule,
                                ECBaseLinElemHorizontalRuleBinder.Class);
                        }
                        return s_class;
                    }
                }

        }
}
