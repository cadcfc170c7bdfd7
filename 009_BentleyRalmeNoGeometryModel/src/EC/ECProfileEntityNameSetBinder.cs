/*
 * Declares two binders that each build and cache a lightweight EC name-set class derived from the
 * feature name set class. One is "ProfilePointEntityNameSet" for ProfilePointEntityNameSet
 * objects, the other "ProfileEntityNameSet" for ProfileEntityNameSet objects. Neither adds
 * properties or relationship delegates; each Class getter only creates its class, with a creation
 * delegate, on first access.
 */
using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.XmlSerialization;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.EC.Profiles;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECProfilePointEntityNameSetBinder
    {
        private const String CLASS_ProfilePointElementNameSet = "ProfilePointEntityNameSet";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<ProfilePointEntityNameSet>(CLASS_ProfilePointElementNameSet, Model.EC.ECFeatureNameSetBinder.Class,
                                                                                      ProfilePointEntityNameSet.Create);

                }

                return m_class;
            }
        }
    }

    /// <summary>
    /// Same pattern as the binder above, with its own cached m_class, so the two classes never
    /// share state.
    /// </summary>
    public class ECProfileEntityNameSetBinder
    {
        private const String CLASS_ProfileElementNameSet = "ProfileEntityNameSet";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<ProfileEntityNameSet>(CLASS_ProfileElementNameSet, Model.EC.ECFeatureNameSetBinder.Class,
                                                                                 ProfileEntityNameSet.Create);

                }

                return m_class;
            }
        }
    }
}
