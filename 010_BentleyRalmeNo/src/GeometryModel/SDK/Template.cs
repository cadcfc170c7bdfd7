/*
 * Abstract wrapper over a native template, created either from an XML fragment or from a template
 * library. Both static factories delegate to the StandaloneEntityFactory singleton and return
 * whatever it builds.
 */
using System.Runtime.InteropServices;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract class Template : FeaturizedModelEntity
	{
        #region Constructor
        protected unsafe Template(Bentley.Cif.GeometryModel.SDK.Template* native) : base((Bentley.Cif.SDK.ConsensusItem*)native)
		{ }
		#endregion

		#region native
		public unsafe Bentley.Cif.GeometryModel.SDK.Template* GetNativeP()
        {
            return (Bentley.Cif.GeometryModel.SDK.Template*)m_native;
        }
        #endregion
        /// <summary>
    /// The xml content
    /// </summary>
        public virtual string XMLFragment
        {
            set { }
        }
        /// <summary>
        /// Passes the connection, fragment and unit flag straight through; parsing happens in the
        /// factory.
        /// </summary>
        public static Template CreateFromXMLFragment(Bentley.RalmeNo.SDK.ConsensusConnection con, string xmlFragment, [MarshalAs(UnmanagedType.U1)] bool isImperialUnits)
        {
            return StandaloneEntityFactory.GetInstance().CreateFromXMLFragment(con, xmlFragment, isImperialUnits);
        }
        /// <summary>
        /// Forwards the connection, library and path unchanged to the factory.
        /// </summary>
        public static Template CreateFromTemplateLibrary(Bentley.RalmeNo.SDK.ConsensusConnection con, string tempateLib, string templatePath)
        {
            return StandaloneEntityFactory.GetInstance().CreateFromTemplateLibrary(con, tempateLib, templatePath);
        }
    }
	
}
