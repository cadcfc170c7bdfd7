/*
 * Registers the Transition ECClass, derived from the corridor drop class, and binds its three
 * related objects. The Class getter builds the class once, marks it graphic and installs holder
 * delegates. Those delegates map the start template, stop template and XML fragment relationships
 * to the Transition's holder fields by relationship class name, in either direction.
 */
using Bentley.RalmeNo;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Objects.ECDataBinder;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.ModelSpaceData;
using Bentley.RalmeNo.Geometry.Kernel;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
    /// <summary>
    /// Define the ECTransition class
    /// </summary>
    public class ECTransitionBinder
    {
        /// <summary>
        /// Stays null until Class first builds the lightweight class.
        /// </summary>
        private static ModelLightweightClass m_class = null;

        //  This is the name of the ECClass described by this binder class.  The string must match that 
        //  of the ECClass in the ECSchema.
        private const string CLASS_Transition = "Transition";

        /// <summary>
        /// The private constructor means the binder is used only through its static Class property.
        /// </summary>
        private ECTransitionBinder() { }

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    #region Lightweight Class Construction
                    // Instances come from Transition.Create, and the parent class is
                    // ECCorridorDropBinder.Class.
                    m_class = ModelLightweightClass.Create(
                        CLASS_Transition,
                        ECCorridorDropBinder.Class,
                        delegate { return Transition.Create(); }
                        );

                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    m_class.SetObjectHolderDelegates(
                        SetObjectHolder,
                        GetObjectHolder);
                }
                #endregion

                return m_class;
            }
        }

        /// <summary>
        /// Returns the holder matching the relationship name, such as StopTemplateHolder for
        /// Transition__Template_Stop; other names return null, and the cast throws if the instance
        /// is not a Transition.
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder value = null;

            switch(relation.RelationshipClass.Name)
            {
                case "Transition__Template_Start":
                    return ((Transition)instance).StartTemplateHolder;
                case "Transition__Template_Stop":
                    return ((Transition)instance).StopTemplateHolder;
                case "Transition__XMLFragment":
                    return ((Transition)instance).XmlFragmentHolder;
                default:
                    break;
            }            
            return value;
        }

        /// <summary>
        /// Stores the holder in the field picked by the same names; other relationship names leave
        /// the Transition unchanged.
        /// </summary>
        static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch(relation.RelationshipClass.Name)
            {
                case "Transition__Template_Start":
                    ((Transition)instance).StartTemplateHolder = holder;
                    break;
                case "Transition__Template_Stop":
                    ((Transition)instance).StopTemplateHolder = holder;
                    break;
                case "Transition__XMLFragment":
                    ((Transition)instance).XmlFragmentHolder = holder;
                    break;
                default:
                    break;
            }
        }
    }
}
