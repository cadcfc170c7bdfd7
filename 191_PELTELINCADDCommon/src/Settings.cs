using System.Configuration;

namespace PELTELIN.CADD.Common
{
    /// <summary>
    /// Application settings of the common library.
    /// </summary>
    public sealed class Settings : ApplicationSettingsBase
    {
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        /// <summary>
        /// The release name the MicroStation environment's registry keys and variables are built from.
        /// </summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("FDOTSS4")]
        public string MicrostationReleaseVersion
        {
            get { return (string)this["MicrostationReleaseVersion"]; }
        }
    }
}
