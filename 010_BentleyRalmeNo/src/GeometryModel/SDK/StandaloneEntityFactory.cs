using System;
using System.Linq;
using Bentley.RalmeNo.SDK;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Singleton factory for standalone templates; the concrete implementation is injected through
    /// SetFactory.
    /// </summary>
    abstract internal class StandaloneEntityFactory
    {
        private static StandaloneEntityFactory s_instance = null;

        // load entity data from string
        abstract public Template CreateFromXMLFragment(ConsensusConnection con, String xmlFragment, [MarshalAs(UnmanagedType.U1)] bool isImperialUnits);
        
        // Load entity from template library.
        // templateLib: library file name
        // templatepath: path in the template library
        abstract public Template CreateFromTemplateLibrary(ConsensusConnection con, String templateLib, String templatePath);

        // for internal use.
        public static void SetFactory(StandaloneEntityFactory inst)
        {
            // Replaces any earlier factory; the last call wins for every later GetInstance.
            s_instance = inst;
        }
        /// <summary>
        /// Runs SDK initialization first so a factory can be registered before it is read; the
        /// result is null if none was set.
        /// </summary>
        static public StandaloneEntityFactory GetInstance()
        {
            global::Bentley.RalmeNo.SDK.CivilSDK.Initialize();      
            
            return s_instance;
        }
    }
}
