/*
 * Registers the ModelDetailingModel lightweight EC class on first access, parented on
 * DomainModelBaseBinder's class and created through ModelDetailingModel.Create. SchemaFactory uses
 * it as the source of the two name-set relationships it embeds in the model.
 */
using System;
using System.Windows.Forms;

using Bentley.Civil;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Geometry.ParametricCell.EC;
using Bentley.RalmeNo.DomainModel;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
    public class ECModelDetailingModelBinder
    {
        private static ModelLightweightClass m_class;
        private const string CLASS_ModelDetailingModel = "ModelDetailingModel";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<ModelDetailingModel>(CLASS_ModelDetailingModel,
                              DomainModelBaseBinder.Class, new System.Func<ModelDetailingModel>(ModelDetailingModel.Create));
                }

                return m_class;
            }
        }
    }
}
