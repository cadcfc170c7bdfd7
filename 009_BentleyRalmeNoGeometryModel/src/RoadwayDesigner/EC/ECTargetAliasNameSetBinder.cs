/*
 * Supplies the EC class for the concrete TargetAliasNameSet. It is built once, on the first read
 * of Class, with the named-entity set embedding binder's class as its base and
 * TargetAliasNameSet.Create as its creation method. It adds no properties, relationships or
 * dirty-checking delegates.
 */
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
        public class ECTargetAliasNameSetBinder
        {
            static private ModelLightweightClass m_class;
            public static ModelLightweightClass Class
            {
                get
                {
                    if (null == m_class)
                    {
                        m_class = ModelLightweightClass.Create<TargetAliasNameSet>(CLASS_TargetAliasNameSet, ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Class, TargetAliasNameSet.Create);
                    }

                    return m_class;
                }
            }


                // ----------------------------------------------------------------------------
                //
                private const string CLASS_TargetAliasNameSet = "TargetAliasNameSet";
        }
}
