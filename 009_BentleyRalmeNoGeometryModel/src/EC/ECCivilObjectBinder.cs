using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// CivilObject  object..
    /// EC Definition:
    /// <![CDATA[
    /// <Class typeName="CivilObject" isAbstract="false" description="A class for Civil objects.  The GUID for objects of this class type is ECB666A3-BF96-4433-B4F7-D2368FBD0E9E.
    /// 	">
    ///	<BaseClass>ECGeometricComponentBinder</BaseClass>
    ///</Class>
    /// ]]>
    /// </summary>
    public class ECCivilObjectBinder
        {
        /// <summary>
        /// The EC class name this binder registers.
        /// </summary>
        private const string CLASS_CivilObject = "CivilObject";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Concrete class, so a factory is passed to create new instances; the boolean
                    // argument is passed as false.
                    m_class = ModelLightweightClass.Create<CivilObject>(CLASS_CivilObject, ECClassBinder<ECGeometricComponentBinder>.Class, false, () => CivilObject.Create());

                    // Need this here because C# cannot override static methods.
                    // Want to avoid checking all classes to see if they contain the graphic attribute. 
                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    }

                return m_class;
                }
            }
        }
    }
