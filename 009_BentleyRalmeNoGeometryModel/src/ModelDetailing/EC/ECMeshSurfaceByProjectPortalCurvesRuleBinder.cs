/*
 * Registers the MeshSurfaceByProjectPortalCurvesRule lightweight EC class, parented on
 * ECBaseGeometricRuleBinder's class. It has a boolean PrjDirection property and a double
 * PrjDistance property. Both are backed by named static delegates that read and write the rule's
 * m_IsForward and m_ProjectDistance fields directly. Each property carries its PropertyIndex
 * value, which the delegates receive as propertyData and check before touching the rule.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.Civil;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
    [SuppressMessage("Microsoft.Performance", "CA1812", Justification="Instantiated using reflection dynamically.")]
    internal class ECMeshSurfaceByProjectPortalCurvesRuleBinder
    {

        private const string PROP_MeshSurfaceByProjectPortalCurvesRule_PrjDirection = "PrjDirection";
        private const string PROP_MeshSurfaceByProjectPortalCurvesRule_PrjDistance  = "PrjDistance";
        /// <summary>
        /// PrjDirection is 1 and PrjDistance is 2. These are the values the delegates compare.
        /// </summary>
        private enum PropertyIndex
        {
            PrjDirection = 1,
            PrjDistance
        }

        private static ModelLightweightClass m_class;
        private const string CLASS_MeshSurfaceByProjectPortalCurvesRule = "MeshSurfaceByProjectPortalCurvesRule";

        #region public class definition

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<MeshSurfaceByProjectPortalCurvesRule>(CLASS_MeshSurfaceByProjectPortalCurvesRule, ECBaseGeometricRuleBinder.Class, new System.Func<MeshSurfaceByProjectPortalCurvesRule>(MeshSurfaceByProjectPortalCurvesRule.Create));

                    // The direction is exposed as a boolean, backed by the rule's m_IsForward
                    // field.
                    LightweightBooleanType.ValueDelegate fetchIsprjDirectionfromrDelegate = new LightweightBooleanType.ValueDelegate(GetBoolDelegate);
                    LightweightBooleanType.SetDelegate setIsprjDirectionDelegate          = new LightweightBooleanType.SetDelegate(SetBoolDelegate);
                    LightweightBooleanType prjDirectionDelegate                           = new LightweightBooleanType(fetchIsprjDirectionfromrDelegate, setIsprjDirectionDelegate);

                    // The distance is exposed as a double, backed by the rule's m_ProjectDistance
                    // field.
                    LightweightDoubleType.ValueDelegate fetchprjDistancefromrDelegate = new LightweightDoubleType.ValueDelegate(GetDoubleDelegate);
                    LightweightDoubleType.SetDelegate setprjDistanceDelegate          = new LightweightDoubleType.SetDelegate(SetDoubleDelegate);
                    LightweightDoubleType prjDistanceDelegate                         = new LightweightDoubleType(fetchprjDistancefromrDelegate, setprjDistanceDelegate);

                    // The indexes stored here, 1 and 2, are what the delegates below test as
                    // propertyData.
                    LightweightProperty prjDirectionProp = new LightweightProperty(PROP_MeshSurfaceByProjectPortalCurvesRule_PrjDirection, prjDirectionDelegate, PropertyIndex.PrjDirection);
                    m_class.Add(prjDirectionProp);

                    LightweightProperty prjDistanceProp = new LightweightProperty(PROP_MeshSurfaceByProjectPortalCurvesRule_PrjDistance, prjDistanceDelegate, PropertyIndex.PrjDistance);
                    m_class.Add(prjDistanceProp);
                }

                return m_class;
            }
        }

        #region Delegates
        private static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            MeshSurfaceByProjectPortalCurvesRule msRule = instanceData as MeshSurfaceByProjectPortalCurvesRule;

            // Any index other than PrjDirection reads true here, while the double getter falls
            // back to 0.0.
            if ((PropertyIndex)propertyData == PropertyIndex.PrjDirection)
            {
                return msRule.m_IsForward;
            }

            return true;
        }

        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            MeshSurfaceByProjectPortalCurvesRule msRule = instanceData as MeshSurfaceByProjectPortalCurvesRule;

            // Writes m_IsForward only for the PrjDirection index.
            if ((PropertyIndex)propertyData == PropertyIndex.PrjDirection)
            {
                msRule.m_IsForward = value;
            }
        }

        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            MeshSurfaceByProjectPortalCurvesRule msRule = instanceData as MeshSurfaceByProjectPortalCurvesRule;

            // Returns the projection distance only for index 2, and 0.0 otherwise.
            if ((PropertyIndex)propertyData == PropertyIndex.PrjDistance)
            {
                return msRule.m_ProjectDistance;
            }

            return 0.0;
        }

        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            MeshSurfaceByProjectPortalCurvesRule msRule = instanceData as MeshSurfaceByProjectPortalCurvesRule;

            // Writes m_ProjectDistance only for the PrjDistance index. Other indexes change
            // nothing.
            if ((PropertyIndex)propertyData == PropertyIndex.PrjDistance)
            {
                msRule.m_ProjectDistance = value;
            }
        }
        #endregion Delegates
        #endregion public class definition
    }
}
