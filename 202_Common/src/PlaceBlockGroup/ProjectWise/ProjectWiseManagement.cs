namespace PlaceBlockGroup.ProjectWise
{
    /// <summary>
    /// Document-management (ProjectWise) support of the add-in: the bridge is connected once at start (again when asked),
    /// and data is read from the document server only while it is connected.
    /// </summary>
    internal static class ProjectWiseManagement
    {
        private static ProjectWiseSupportStatus status = ProjectWiseSupportStatus.Uninitialized;

        /// <summary>
        /// Connects the bridge unless it is connected and no new start is asked for; a failure leaves the support in
        /// error and reports the bridge's message.
        /// </summary>
        public static void InitializeSupport(bool reinitialize)
        {
            if (status == ProjectWiseSupportStatus.Initialized && !reinitialize)
                return;

            status = pwbridge.net.PwBridge.Initialize() ? ProjectWiseSupportStatus.Initialized : ProjectWiseSupportStatus.Error;
            if (status == ProjectWiseSupportStatus.Error)
                Active.PWErrorMessages("InitializeSupport");
        }

        /// <summary>Whether libraries and data come from the document server (only while the bridge is connected).</summary>
        public static bool UseDataFromPW()
        {
            return status == ProjectWiseSupportStatus.Initialized;
        }
    }
}
