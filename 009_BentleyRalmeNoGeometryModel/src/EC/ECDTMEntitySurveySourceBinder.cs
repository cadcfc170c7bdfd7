/*
 * Defines the concrete EC class "DTMEntityBySurveySource" for DTMEntitySurveySource. It adds no
 * properties of its own and is built once on first access.
 */
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDTMEntitySurveySourceBinder

        {
        #region DTMEntityBySurveySource EC class (hard coded strings)

        private const string CLASS_DTMEntityBySurveySource = "DTMEntityBySurveySource";
       
        #endregion

        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Passing ECDTMEntitySourceBinder.Class builds the shared source class first.
                    // DTMEntitySurveySource.Create is the factory; the EC name differs from the C#
                    // type name.
                    m_class = ModelLightweightClass.Create<DTMEntitySurveySource>(CLASS_DTMEntityBySurveySource,
                                                                                  ECDTMEntitySourceBinder.Class, DTMEntitySurveySource.Create);
                    }

                return m_class;
                }
            }
        }
    }
