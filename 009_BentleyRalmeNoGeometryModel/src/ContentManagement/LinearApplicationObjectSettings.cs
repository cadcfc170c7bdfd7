/*
 * Abstract base for linear object settings that adds nothing to ApplicationObjectSettings; its
 * protected constructor only calls the base constructor.
 */
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry.ParametricCell;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    public abstract class LinearApplicationObjectSettings : ApplicationObjectSettings
        {
        protected LinearApplicationObjectSettings()
            : base()
            {
            }
        }              
    }
