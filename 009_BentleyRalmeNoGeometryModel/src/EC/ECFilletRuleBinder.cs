/*
 * Registers the lightweight EC class "FilletRule" as a subclass of the complex transition rule
 * class. It exposes the X and Y of a fillet rule's intersection selector point as two double
 * properties. The Class getter builds the class on first access and caches it in m_class, and
 * later calls return that same object. Both properties share one double type. Its get and set
 * delegates receive the PropertyIndex given as property data and switch on it to reach the
 * matching coordinate of the FilletRule instance.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.RalmeNo.Geometry;
namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECFilletRuleBinder 
   {
   const string CLASS_FilletRule = "FilletRule";
   const string PROP_FilletRule_IntersectionSelectorPointX = "FilletRule_IntersectionSelectorPointX";
   const string PROP_FilletRule_IntersectionSelectorPointY = "FilletRule_IntersectionSelectorPointY";
   const string PROP_FilletRule_BackTransitionType = "BackTransitionType";
   const string PROP_FilletRule_AheadTransitionType = "AheadTransitionType";

        /// <summary>
        /// FilletRule:
        /// </summary>
        private enum PropertyIndex
            {

            /// <summary>
            /// These values are the property data handed back to the delegates, so they alone tell
            /// X from Y; any renumbering must keep the two values distinct.
            /// </summary>
            IntersectionSelectorPointX = 1,
            IntersectionSelectorPointY = 2,
            };
        
  
        /// <summary>
        /// Gets the ECLightweightClass
        /// </summary>
        static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent class comes from the complex transition rule binder's Class
                    // property, and FilletRule.Create is passed as the factory for new instances.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<FilletRule> (CLASS_FilletRule, ECComplexTransitionRuleBinder.Class, FilletRule.Create);
                    // One double type serves both coordinate properties, and the delegates tell
                    // them apart only by the property data.
                    Bentley.ECObjects.Lightweight.LightweightDoubleType doubleType = new Bentley.ECObjects.Lightweight.LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    Bentley.ECObjects.Lightweight.LightweightProperty prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_FilletRule_IntersectionSelectorPointX, doubleType , PropertyIndex.IntersectionSelectorPointX);
                    m_class.Add (prop);
                    prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_FilletRule_IntersectionSelectorPointY, doubleType , PropertyIndex.IntersectionSelectorPointY);
                    m_class.Add (prop);

                    }
                return m_class;
                }
            }
        
        
        /////////////////////////////////////////////////////////////////////////////////
        private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            // propertyData is the PropertyIndex given when the property was created, and
            // instanceData is expected to be a FilletRule.
            PropertyIndex id = (PropertyIndex)propertyData;
            switch (id)
                {
                case PropertyIndex.IntersectionSelectorPointX:
                    return (instanceData as FilletRule).IntersectionSelectorPoint.X;

                case PropertyIndex.IntersectionSelectorPointY:
                    return (instanceData as FilletRule).IntersectionSelectorPoint.Y;

                default:
                    break;
                }

            // Any index other than X or Y yields 0.0 rather than an error.
            return 0.0;
            }
        ////////////////////////////////////////////////////////////////////////////////////////
        private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, double value)
            {
            PropertyIndex id = (PropertyIndex)propertyData;
            // Each write changes one coordinate through SetIntersectionSelectorPointX or
            // SetIntersectionSelectorPointY instead of replacing the point, and an unknown index
            // changes nothing.
            switch (id)
                {
                case PropertyIndex.IntersectionSelectorPointX:
                    (instanceData as FilletRule).SetIntersectionSelectorPointX(value);
                    break;

                case PropertyIndex.IntersectionSelectorPointY:
                    (instanceData as FilletRule).SetIntersectionSelectorPointY(value);
                    break;
                }

            }
        ////////////////////////////////////////////////////////////////////////////////////////
        }
}
