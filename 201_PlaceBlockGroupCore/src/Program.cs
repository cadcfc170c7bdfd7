using System.ComponentModel;
using Autodesk.AutoCAD.DatabaseServices;
using Common;
using Common.AECObjects;

namespace PlaceBlockGroupCore
{
    public class Program
    {
        public static ObjectIdCollection ExternalCollection { get; set; }
        public static AECMergeDatabase aecdb { get; set; }
        public static AppSettings settings;

        /// <summary>
        /// Meant as a PropertyChanged handler: every change to any setting writes all settings to
        /// disk.
        /// </summary>
        public static void SaveSettings(object sender, PropertyChangedEventArgs e)
        {
            // We found that anything that changes in settings fires the save.  
            // we don't have to manage what we change we just have to save the settings, 
            // since this was fired from the property change event in the first place.

            Properties.Settings.Default.Save();
        }
    }
}
