namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Starts the civil toolkit (the native engine behind the SDK) once, before any factory of the SDK is read.
    /// </summary>
    public static class CivilSDK
    {
        private static bool s_initialized;

        public static void Initialize()
        {
            if (s_initialized)
                return;
            Module1.CivilSDK_Initialize();
            s_initialized = true;
        }
    }
}
