namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Class that provides CIF schema version info in the active DGN.
    /// </summary>
    public partial class MSDgnFileInfo
    {
        private static MSDgnFileInfo s_instance;

        /// <summary>
        /// Constructor.
        /// </summary>
        public MSDgnFileInfo() { }

        /// <summary>
        /// Gets the singleton instance of <see cref="MSDgnFileInfo"/> class.
        /// </summary>
        public static MSDgnFileInfo Instance
        {
            get
            {
                // The lazy set has no lock, so two threads racing on the first access can each
                // build an instance and the last write wins. The public constructor also allows
                // other instances.
                if (null == s_instance) s_instance = new MSDgnFileInfo();
                return s_instance;
            }
        }

        /// <summary>
        /// Gets the information about CIF schemas in active DGN.
        /// </summary>
        public CifDgnSchemaVersionInfo CurrentSchemaVersionInfo { get { return GetCurrentSchemaVersionInfo(false); } }
    }
}
