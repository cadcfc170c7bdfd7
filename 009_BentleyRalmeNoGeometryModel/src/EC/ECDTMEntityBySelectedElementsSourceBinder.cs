using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Concrete source class of a terrain built from the selected elements; everything comes from the
    /// DTMEntitySource base.
    /// </summary>
    public class ECDTMEntityBySelectedElementsSourceBinder
        {
        private const string CLASS_DTMEntityBySelectedElementsSource = "DTMEntityBySelectedElementsSource";

        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<DTMEntityBySelectedElementsSource>(CLASS_DTMEntityBySelectedElementsSource,
                                                                                  ECDTMEntitySourceBinder.Class, DTMEntityBySelectedElementsSource.Create);
                    }

                return m_class;
                }
            }
        }
    }
