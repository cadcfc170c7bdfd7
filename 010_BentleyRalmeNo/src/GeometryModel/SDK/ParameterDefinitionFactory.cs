/*
 * Holds one process-wide factory for DistanceDefinition objects behind an abstract class.
 * SetFactory stores an instance, replacing any earlier one, and GetInstance runs
 * CivilSDK.Initialize on every call before returning the stored instance, or null if none is
 * stored. Subclasses supply two overloads: one taking start and end methods plus distances, one
 * taking distances alone.
 */
#pragma warning disable 1591, 1573, 0114

using System.Diagnostics.CodeAnalysis;

using Bentley.ECObjects.X3;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.X1;
using Bentley.ECObjects.Schema.X3;
using Bentley.ECObjects.MixedMode;

//-----------------------------------------------------------------------------------------

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    internal abstract class ParameterDefinitionFactory
    {
        static public ParameterDefinitionFactory GetInstance()
        {
            Bentley.RalmeNo.SDK.CivilSDK.Initialize();
            return s_instance;
        }

        static ParameterDefinitionFactory s_instance = null;
        public static void SetFactory(ParameterDefinitionFactory inst)
        {
            s_instance = inst;
        }

        public abstract DistanceDefinition CreateDistanceDefinition(DistanceDefinition.DistanceDefinitionMethod startMethod,
            double startDistance, DistanceDefinition.DistanceDefinitionMethod endMethod, double endDistance);

        public abstract DistanceDefinition CreateDistanceDefinition(double startDistance, double endDistance);
    }
}
